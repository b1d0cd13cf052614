/*
 * Integer column that edits cells with an IntegerUpDown, supplied to the generic numeric base
 * through GetEditingElement. The static constructor makes one shared, sealed style the default
 * EditingElementStyle for this type.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;


namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridIntegerUpDownColumn : DataGridNumericUpDownColumnBase<int>
    {
        
        static DataGridIntegerUpDownColumn()
        {
            // prepare Default style for edit template
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridIntegerUpDownColumn), new FrameworkPropertyMetadata(DefaultEditingElementStyle));
        }

        public DataGridIntegerUpDownColumn() : base()
        {
            
        }

        private static Style _defaultEditingElementStyle;
        public static Style DefaultEditingElementStyle
        {
            get
            {
                // The style is built on first use and then cached. It extends the application's
                // IntegerUpDown style, so that resource must be findable through
                // Application.Current when this type is first initialised, or FindResource throws.
                // Sealing the style lets every column share the one instance.
                if (_defaultEditingElementStyle == null)
                {
                    _defaultEditingElementStyle = new Style(typeof(IntegerUpDown));
                    _defaultEditingElementStyle.BasedOn = ((Style)Application.Current.FindResource(typeof(IntegerUpDown)));

                    // Alignment to left
                    _defaultEditingElementStyle.Setters.Add(new Setter(InputBase.TextAlignmentProperty, TextAlignment.Left));
                    _defaultEditingElementStyle.Setters.Add(new Setter(Control.PaddingProperty, new Thickness(0, 3, 0, 3)));

                    // Seal style
                    _defaultEditingElementStyle.Seal();
                }
                return _defaultEditingElementStyle;
            }
        }

        public override CommonNumericUpDown<int> GetEditingElement()
        {
            return new IntegerUpDown();
        }
    }
}
