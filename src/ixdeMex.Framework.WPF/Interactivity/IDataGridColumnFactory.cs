using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Makes the DataGrid column for one item of DataGridColumnGeneratorBehavior.Columns; index
    /// counts the generated columns from 0.
    /// </summary>
    public interface IDataGridColumnFactory
    {
        DataGridColumn Create(object column, int index);
    }
}
