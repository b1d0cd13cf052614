using System.Windows;
using System.Windows.Media;


namespace ixdeMex.Framework.WPF.Controls
{






    /// <summary>
    /// Extends the base content control with three styleable properties: ContentWidth (default
    /// NaN), TextForeground for the footer text, and HorizontalFooterAlignment (default Stretch).
    /// Nothing here reads them or reacts to changes. The overridden default style key makes a style
    /// keyed to Placeholder apply.
    /// </summary>
    public class Placeholder : Framework.WPF.Controls.ContentControl
    {
        public static readonly DependencyProperty ContentWidthProperty;
        public static readonly DependencyProperty TextForegroundProperty;
        public static readonly DependencyProperty HorizontalFooterAlignmentProperty;
        public double ContentWidth
        {
            get
            {
                return System.Convert.ToDouble(GetValue(ContentWidthProperty));
            }

            set
            {
                SetValue(ContentWidthProperty, value);
            }
        }

        /// <summary>
        /// Gets or sets the foreground brush for the footer text.
        /// </summary>
        /// <value>The foreground brush for the footer text.</value>
        public Brush TextForeground
        {
            get
            {
                return (Brush)GetValue(TextForegroundProperty);
            }

            set
            {
                SetValue(TextForegroundProperty, value);
            }
        }

        public HorizontalAlignment HorizontalFooterAlignment
        {
            get
            {
                return (HorizontalAlignment)GetValue(HorizontalFooterAlignmentProperty);
            }

            set
            {
                SetValue(HorizontalFooterAlignmentProperty, value);
            }
        }

        public Placeholder()
        {
        }

        /// <summary>
        /// The public property fields are assigned only here, before any instance or static member
        /// use.
        /// </summary>
        static Placeholder()
        {
            // NaN is WPF's value for an automatic width, so a Width bound to this property sizes
            // itself unless a number is set.
            ContentWidthProperty = DependencyProperty.Register("ContentWidth", typeof(double), typeof(Placeholder), new FrameworkPropertyMetadata(double.NaN));
            TextForegroundProperty = DependencyProperty.Register("TextForeground", typeof(Brush), typeof(Placeholder), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
            // Stretch is the default when no footer alignment is given.
            HorizontalFooterAlignmentProperty = DependencyProperty.Register(nameof(HorizontalFooterAlignment), typeof(HorizontalAlignment), typeof(Placeholder), new FrameworkPropertyMetadata(HorizontalAlignment.Stretch));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Placeholder), new FrameworkPropertyMetadata(typeof(Placeholder)));
        }
    }
}
