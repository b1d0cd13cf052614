/*
 * Extends the WPF Expander with a bindable CanExpand flag that defaults to true. It also overrides
 * the default style key, so a style keyed to this subclass replaces the base Expander style.
 */
namespace ixdeMex.Framework.WPF.Controls
{








    public class Expander : System.Windows.Controls.Expander
    {
        #region  CanExpand 

        public static readonly System.Windows.DependencyProperty CanExpandProperty;
        /// <summary>
        /// Explicitly static constructor to tell C# compiler
        /// not to mark type as beforefieldinit
        /// </summary>
        static Expander()
        {
            // Plain PropertyMetadata is used, so setting CanExpand runs no change callback or
            // coercion in this class.
            CanExpandProperty = System.Windows.DependencyProperty.Register("CanExpand", typeof(bool), typeof(Expander), new System.Windows.PropertyMetadata(true));
            System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Expander), new System.Windows.FrameworkPropertyMetadata(typeof(Expander)));
        }

        public bool CanExpand
        {
            get
            {
                return System.Convert.ToBoolean(this.GetValue(CanExpandProperty));
            }
            set
            {
                this.SetValue(CanExpandProperty, value);
            }
        }
        #endregion
    }
}
