using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A progress bar whose visual is created and drawn by the worker-thread container, so it keeps
    /// animating while the UI thread is busy. Its own properties are the values that get forwarded
    /// to that visual.
    /// </summary>
    public class ProgressBar : WorkerThreadElementContainer
    {

        public ProgressBar()
        {
            // Only the properties listed here reach the renderer. A new dependency property on
            // this class must also be added to this list, or changes to it will not show.
            ForwardedProperties.AddRange(new DependencyProperty[] {
                ForegroundProperty,
                BackgroundProperty,
                IsIndeterminateProperty,
                OrientationProperty,
                WidthProperty,
                HeightProperty,
                MinimumProperty,
                MaximumProperty,
                ValueProperty,
                CornerRadiusProperty
            });
        }

        /// <summary>
        /// Foreground
        /// </summary>
        public static readonly DependencyProperty ForegroundProperty = Control.ForegroundProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Foreground
        /// </summary>
        /// <returns>The Brush</returns>
        /// <value>The Brush</value>
        public Brush Foreground
        {
            get
            {
                return (Brush)GetValue(ForegroundProperty);
            }
            set
            {
                SetValue(ForegroundProperty, value);
            }
        }

        /// <summary>
        /// Background
        /// </summary>
        public static readonly DependencyProperty BackgroundProperty = Control.BackgroundProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Background
        /// </summary>
        /// <returns>The Brush</returns>
        /// <value>The Brush</value>
        public Brush Background
        {
            get
            {
                return (Brush)GetValue(BackgroundProperty);
            }
            set
            {
                SetValue(BackgroundProperty, value);
            }
        }

        /// <summary>
        /// IsIndeterminate
        /// </summary>
        public static readonly DependencyProperty IsIndeterminateProperty = System.Windows.Controls.ProgressBar.IsIndeterminateProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the IsIndeterminate
        /// </summary>
        /// <returns>The IsIndeterminate</returns>
        /// <value>The IsIndeterminate</value>
        public bool IsIndeterminate
        {
            get
            {
                // Converts through the Visual Basic runtime conversion rather than a direct cast,
                // so a null or non-boolean stored value is converted instead of failing with a
                // cast error.
                return Conversions.ToBoolean(GetValue(IsIndeterminateProperty));
            }
            set
            {
                SetValue(IsIndeterminateProperty, value);
            }
        }

        /// <summary>
        /// Orientation
        /// </summary>
        public static readonly DependencyProperty OrientationProperty = System.Windows.Controls.ProgressBar.OrientationProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Orientation
        /// </summary>
        /// <returns>The Orientation</returns>
        /// <value>The Orientation</value>
        public Orientation Orientation
        {
            get
            {
                return (Orientation)GetValue(OrientationProperty);
            }
            set
            {
                SetValue(OrientationProperty, value);
            }
        }

        /// <summary>
        /// Minimum
        /// </summary>
        public static readonly DependencyProperty MinimumProperty = RangeBase.MinimumProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Minimum
        /// </summary>
        /// <returns>The Minimum</returns>
        /// <value>The Minimum</value>
        public double Minimum
        {
            get
            {
                return (double)GetValue(MinimumProperty);
            }
            set
            {
                SetValue(MinimumProperty, value);
            }
        }

        /// <summary>
        /// Maximum
        /// </summary>
        public static readonly DependencyProperty MaximumProperty = RangeBase.MaximumProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Maximum
        /// </summary>
        /// <returns>The Maximum</returns>
        /// <value>The Maximum</value>
        public double Maximum
        {
            get
            {
                return (double)GetValue(MaximumProperty);
            }
            set
            {
                SetValue(MaximumProperty, value);
            }
        }

        /// <summary>
        /// Value
        /// </summary>
        public static readonly DependencyProperty ValueProperty = RangeBase.ValueProperty.AddOwner(typeof(ProgressBar));

        /// <summary>
        /// Gets or sets the Value
        /// </summary>
        /// <returns>The Value</returns>
        /// <value>The Value</value>
        public double Value
        {
            get
            {
                return (double)GetValue(ValueProperty);
            }
            set
            {
                SetValue(ValueProperty, value);
            }
        }

        /// <summary>
        /// CornerRadius
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = Border.CornerRadiusProperty.AddOwner(typeof(ProgressBar));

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
        /// Every progress bar shares this dispatcher group, so they are drawn on the same
        /// background dispatcher rather than each getting a thread of its own.
        /// </summary>
        protected override string DispatcherGroup
        {
            get
            {
                return BackgroundDispatcherGroups.ProgressIndicatorGroup;
            }
        }

        /// <summary>
        /// Called by the container to build the visual on the worker thread. It must return a fresh
        /// renderer each time, because that element belongs to the dispatcher that created it.
        /// </summary>
        protected override UIElement CreateRootUIElement()
        {
            return new ProgressBarRenderer();
        }
    }
}
