/*
 * A DataGrid column that displays each cell's bound value in an AgeTextBlock through its
 * AgeProperty. The same kind of element is built for both display and editing, and both modes
 * share one style looked up by the column's name.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridAgeColumn : DataGridBoundColumn
    {
        public DataGridAgeColumn()
        {
        }

        static DataGridAgeColumn()
        {
            // Both style defaults are overridden in the static constructor, so they apply to every
            // instance of this column type. The style is looked up once, when the type is first
            // used.
            ElementStyleProperty.OverrideMetadata(typeof(DataGridAgeColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridAgeColumn")));
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridAgeColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridAgeColumn")));
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            // Editing reuses the display element, so entering edit mode shows the same read-only
            // block and no editor control.
            return GenerateElement(cell, dataItem);
        }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            AgeTextBlock txt = new AgeTextBlock();
            // The column's Binding is applied to AgeProperty, so the bound value reaches the block
            // through that property and not through Text.
            ApplyBinding(txt, AgeTextBlock.AgeProperty);
            ApplyStyle(txt, false);
            return txt;
        }


    }
}
