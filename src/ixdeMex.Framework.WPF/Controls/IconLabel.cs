/*
 * A Label that carries icon settings as dependency properties (fill brush, path geometry, height,
 * width and indent) so they can be styled, bound and animated. The class itself only stores these
 * values and draws nothing; its static constructor points WPF at a style keyed by the IconLabel
 * type.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class IconLabel : Label
    {
        /// <summary>
        /// Defaults to null, so no icon brush applies until one is set or styled.
        /// </summary>
        public static readonly DependencyProperty IconFillProperty = DependencyProperty.Register("IconFill", typeof(Brush), typeof(IconLabel), new PropertyMetadata(null));



        public static readonly DependencyProperty IconDataProperty = DependencyProperty.Register("IconData", typeof(Geometry), typeof(IconLabel));

        /// <summary>
        /// Height and width default to NaN, the value WPF sizing properties read as Auto, rather
        /// than to zero.
        /// </summary>
        public static readonly DependencyProperty IconHeightProperty = DependencyProperty.Register("IconHeight", typeof(double), typeof(IconLabel), new PropertyMetadata(double.NaN));

        public static readonly DependencyProperty IconWidthProperty = DependencyProperty.Register("IconWidth", typeof(double), typeof(IconLabel), new PropertyMetadata(double.NaN));

        /// <summary>
        /// The default must be the double 0.0; a boxed int would not match the registered double
        /// type and registration would throw.
        /// </summary>
        public static readonly DependencyProperty IconIndentProperty = DependencyProperty.Register("IconIndent", typeof(double), typeof(IconLabel), new PropertyMetadata(0.0));


        /// <summary>
        /// Overriding the default style key makes WPF look up a style for IconLabel instead of
        /// reusing Label's.
        /// </summary>
        static IconLabel()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(IconLabel), new FrameworkPropertyMetadata(typeof(IconLabel)));
        }


        public Brush IconFill
        {
            get
            {
                return (Brush)GetValue(IconFillProperty);
            }
            set
            {
                SetValue(IconFillProperty, value);
            }
        }

        public Geometry IconData
        {
            get
            {
                return (Geometry)GetValue(IconDataProperty);
            }
            set
            {
                SetValue(IconDataProperty, value);
            }
        }
        public double IconHeight
        {
            get
            {
                // The CLR wrappers only forward to GetValue and SetValue; bindings and styles
                // bypass them, so logic added here would not run for those.
                return Conversions.ToDouble(GetValue(IconHeightProperty));
            }
            set
            {
                SetValue(IconHeightProperty, value);
            }
        }
        public double IconWidth
        {
            get
            {
                return Conversions.ToDouble(GetValue(IconWidthProperty));
            }
            set
            {
                SetValue(IconWidthProperty, value);
            }
        }
        public double IconIndent
        {
            get
            {
                return Conversions.ToDouble(GetValue(IconIndentProperty));
            }
            set
            {
                SetValue(IconIndentProperty, value);
            }
        }
    }
}
