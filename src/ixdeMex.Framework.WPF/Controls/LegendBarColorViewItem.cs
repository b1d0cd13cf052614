using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents an item within a legend bar color view that displays content and an associated color.
    /// </summary>
    /// <remarks>LegendBarColorViewItem extends ContentControl by providing a dedicated color property,
    /// allowing the color to be specified independently of the displayed content. This is typically used in
    /// data-driven visualization scenarios to associate a color swatch with a value or category in a legend. The
    /// control is styled by default for integration with WPF theming systems.</remarks>
    public class LegendBarColorViewItem : ContentControl
    {
        /// <summary>
        /// Represents the dependency property that identifies the Color property for a legend bar color view item.
        /// </summary>
        /// <remarks>Use this field to bind to or reference the Color dependency property when working
        /// with WPF data binding or styling. Binding to this property enables MVVM scenarios where the color can be
        /// updated dynamically. The property's value type is System.Windows.Media.Brush.</remarks>
        public static readonly DependencyProperty ColorProperty;

        /// <summary>
        /// Gets or sets the brush that shows the color associated with this legend item.
        /// </summary>
        public Brush Color
        {
            get
            {
                return (Brush)GetValue(ColorProperty);
            }
            set
            {
                SetValue(ColorProperty, value);
            }
        }

        static LegendBarColorViewItem()
        {
            // No default value is given, so Color stays null until it is set or styled. The
            // metadata holds no change callback, so a new brush only reaches the screen through
            // the template.
            ColorProperty = DependencyProperty.Register("Color", typeof(Brush), typeof(LegendBarColorViewItem), new FrameworkPropertyMetadata(default(PropertyChangedCallback)));
            // This override makes the control take its template from the LegendBarColorViewItem
            // style in the theme instead of the ContentControl one.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(LegendBarColorViewItem), new FrameworkPropertyMetadata(typeof(LegendBarColorViewItem)));
        }

        public LegendBarColorViewItem() : base()
        {
        }
    }
}
