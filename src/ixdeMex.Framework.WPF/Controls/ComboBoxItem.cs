/*
 * Extends the stock ComboBoxItem with HighlightBrush and SelectedBrush, whose identifiers are
 * borrowed from this library's Button through AddOwner, so styles and triggers can use one
 * property for both controls.
 */
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Customized ComboBoxItem with Brush properties.
    /// </summary>
    public class ComboBoxItem : System.Windows.Controls.ComboBoxItem
    {
        #region Constructor

        public ComboBoxItem()
            : base()
        {
        }

        static ComboBoxItem()
        {
            HighlightBrushProperty = Button.HighlightBrushProperty.AddOwner(typeof(ComboBoxItem));
            SelectedBrushProperty = Button.SelectedBrushProperty.AddOwner(typeof(ComboBoxItem));

            // Pointing the default style key at this subclass makes WPF look for a style keyed to
            // it instead of reusing the stock ComboBoxItem style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ComboBoxItem), new FrameworkPropertyMetadata(typeof(ComboBoxItem)));
        }

        #endregion

        #region Properties

        public static readonly DependencyProperty HighlightBrushProperty;

        public Brush HighlightBrush
        {
            get { return (Brush)GetValue(HighlightBrushProperty); }
            set { SetValue(HighlightBrushProperty, value); }
        }

        public static readonly DependencyProperty SelectedBrushProperty;

        public Brush SelectedBrush
        {
            get { return (Brush)GetValue(SelectedBrushProperty); }
            set { SetValue(SelectedBrushProperty, value); }
        }

        #endregion
    }
}
