/*
 * Defines the internal WPF progress bar that the wrapper ProgressBar creates as its root element.
 * It adds a CornerRadius dependency property that shares the wrapper's property identity through
 * AddOwner.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// ProgressIndicator
    /// </summary>
    internal class ProgressBarRenderer : System.Windows.Controls.ProgressBar
    {
        /// <summary>
        /// CornerRadius
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = ProgressBar.CornerRadiusProperty.AddOwner(typeof(ProgressBarRenderer));

        /// <summary>
        /// Gets or sets the CornerRadius
        /// </summary>
        /// <returns>The CornerRadius</returns>
        /// <value>The CornerRadius</value>
        public CornerRadius CornerRadius
        {
            get
            {
                return (CornerRadius)GetValue(CornerRadiusProperty);
            }
            set
            {
                SetValue(CornerRadiusProperty, value);
            }
        }

        /// <summary>
        /// CTor
        /// </summary>
        public ProgressBarRenderer()
        {
        }

        static ProgressBarRenderer()
        {

            // Makes WPF look up a style keyed by this type instead of the base ProgressBar's, so a
            // theme can template it and bind CornerRadius.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ProgressBarRenderer), new FrameworkPropertyMetadata(typeof(ProgressBarRenderer)));
        }
    }
}
