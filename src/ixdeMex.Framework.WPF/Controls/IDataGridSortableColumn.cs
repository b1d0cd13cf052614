/*
 * Columns expose separate settable values for ascending and descending sorting.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public interface IDataGridSortableColumn
    {
        object SortingValueAscending { get; set; }
        object SortingValueDescending { get; set; }
    }
}
