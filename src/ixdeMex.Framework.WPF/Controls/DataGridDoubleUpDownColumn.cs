/*
 * Numeric up-down column for double values: the generic base does the cell work, and this class
 * supplies the read-only and edit styles and a DoubleUpDown as the editor.
 */
using System.Windows;
using System.Windows.Controls;
using ixdeMex.Framework.WPF.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridDoubleUpDownColumn : DataGridNumericUpDownColumnBase<double>
    {
        public DataGridDoubleUpDownColumn() : base()
        {
        }

        static DataGridDoubleUpDownColumn()
        {
            ElementStyleProperty.OverrideMetadata(typeof(DataGridDoubleUpDownColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridDoubleUpDownColumnReadOnly")));
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridDoubleUpDownColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridDoubleUpDownColumnEdit")));
        }

        /// <summary>
        /// Returns a new editor on each call; DoubleUpDown derives from
        /// CommonNumericUpDown&lt;double&gt;.
        /// </summary>
        public override CommonNumericUpDown<double> GetEditingElement()
        {
            var element = new DoubleUpDown();
            return element;
        }
    }
}
