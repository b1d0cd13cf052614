/*
 * Shows a ColorPicker bound to the column binding in each cell, using the same control for display
 * and editing, with one shared style from DataGridColumnStyles as the default for both.
 */
using System.Windows;
using System.Windows.Controls;
using ixdeMex.Framework.WPF;

namespace ixdeMex.Framework.WPF.Controls
{
    
    public class DataGridColorPickerColumn : DataGridBoundColumn
    {
        public DataGridColorPickerColumn() : base()
        {
        }

        static DataGridColorPickerColumn()
        {
            var style = DataGridColumnStyles.GetStyle("DataGridColorPickerColumnEdit");

            ElementStyleProperty.OverrideMetadata(typeof(DataGridColorPickerColumn), new FrameworkPropertyMetadata(style));
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridColorPickerColumn), new FrameworkPropertyMetadata(style));
        }

        /// <summary>
        /// Editing reuses GenerateElement, so a cell has the same control in and out of edit mode.
        /// </summary>
        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            return GenerateElement(cell, dataItem);
        }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            var colorPicker = new ColorPicker();

            ApplyStyle(colorPicker, false);
            DataGridColumnBinding.ApplyDefaultBinding(this, colorPicker, ColorPicker.SelectedColorProperty);

            return colorPicker;
        }
    }
}
