/*
 * A WPF range control adding a stroke thickness, an indeterminate flag and a cancel flag to the
 * Minimum, Maximum and Value it inherits from RangeBase. The static constructor registers these as
 * dependency properties with defaults, and the CLR wrappers read and write through GetValue and
 * SetValue, so bindings, styles and code see one stored value.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public class ProgressSpinner : System.Windows.Controls.Primitives.RangeBase
    {
        public static readonly System.Windows.DependencyProperty EllipseStrokeThicknessProperty;

        public static readonly System.Windows.DependencyProperty IsIndeterminateProperty;

        public static readonly System.Windows.DependencyProperty CanCancelProperty;

        /// <summary>
        /// Holds no setup, because registration and style keying are per type.
        /// </summary>
        public ProgressSpinner()
        {
        }

        static ProgressSpinner()
        {
            // Each default is boxed to the registered type, since Register rejects a default of
            // another type.
            EllipseStrokeThicknessProperty = System.Windows.DependencyProperty.Register("EllipseStrokeThickness", typeof(double), typeof(ProgressSpinner), new System.Windows.PropertyMetadata((object)1.0));
            IsIndeterminateProperty = System.Windows.DependencyProperty.Register("IsIndeterminate", typeof(bool), typeof(ProgressSpinner), new System.Windows.PropertyMetadata((object)false));
            CanCancelProperty = System.Windows.DependencyProperty.Register("CanCancel", typeof(bool), typeof(ProgressSpinner), new System.Windows.PropertyMetadata((object)false));
            // WPF then looks up a theme style keyed by this type, which supplies the visual
            // template.
            System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ProgressSpinner), (System.Windows.PropertyMetadata)new System.Windows.FrameworkPropertyMetadata((object)typeof(ProgressSpinner)));
        }

        public double EllipseStrokeThickness
        {
            get
            {
                // The dependency property stores only doubles, so this conversion just unboxes the
                // stored value.
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(this.GetValue(EllipseStrokeThicknessProperty));
            }
            set
            {
                this.SetValue(EllipseStrokeThicknessProperty, (object)value);
            }
        }

        public bool IsIndeterminate
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(this.GetValue(IsIndeterminateProperty));
            }
            set
            {
                this.SetValue(IsIndeterminateProperty, (object)value);
            }
        }

        public bool CanCancel
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(this.GetValue(CanCancelProperty));
            }
            set
            {
                this.SetValue(CanCancelProperty, (object)value);
            }
        }
    }
}
