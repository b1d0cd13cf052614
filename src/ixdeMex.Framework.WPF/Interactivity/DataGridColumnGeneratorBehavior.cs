/*
 * Builds DataGrid columns from a bound collection, using the bound IDataGridColumnFactory to turn
 * each entry and its index into a DataGridColumn. Each generated column is marked with the
 * IsGenerated attached property, so a rebuild removes only those columns and leaves columns
 * declared directly on the grid in place. Attaching, replacing Columns or Factory, or any change
 * inside an observable Columns collection rebuilds the whole generated set, and detaching removes
 * it. Collection notifications come through CollectionChangedEventManager, a weak-event
 * subscription, so the source collection does not keep the behavior alive.
 */
using System.Collections;
using System.Collections.Specialized;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class DataGridColumnGeneratorBehavior : Behavior<DataGrid>
    {
        /// <summary>
        /// Attached flag on each column this behavior adds. ClearGeneratedColumns relies on it to
        /// tell generated columns from ones declared by hand.
        /// </summary>
        public static readonly DependencyProperty IsGeneratedProperty =
            DependencyProperty.RegisterAttached("IsGenerated", typeof(bool), typeof(DataGridColumnGeneratorBehavior),
                new FrameworkPropertyMetadata(false));
        public static readonly DependencyProperty ColumnsProperty =
            DependencyProperty.Register("Columns", typeof(IEnumerable), typeof(DataGridColumnGeneratorBehavior),
                new FrameworkPropertyMetadata(null, (d, e) => ((DataGridColumnGeneratorBehavior)d).OnColumnsChanged((IEnumerable)e.OldValue, (IEnumerable)e.NewValue)));
        public static readonly DependencyProperty FactoryProperty =
            DependencyProperty.Register("Factory", typeof(IDataGridColumnFactory), typeof(DataGridColumnGeneratorBehavior),
                new FrameworkPropertyMetadata(null, (d, e) => ((DataGridColumnGeneratorBehavior)d).OnFactoryChanged((IDataGridColumnFactory)e.OldValue, (IDataGridColumnFactory)e.NewValue)));

        public DataGridColumnGeneratorBehavior()
        { }

        public static bool GetIsGenerated(DependencyObject d) => (bool)d.GetValue(IsGeneratedProperty);
        public static void SetIsGenerated(DependencyObject d, bool value) => d.SetValue(IsGeneratedProperty, value);

        public IEnumerable Columns
        {
            get { return (IEnumerable)GetValue(ColumnsProperty); }
            set { SetValue(ColumnsProperty, value); }
        }

        private void OnColumnsChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            if (oldValue is INotifyCollectionChanged oldList)
            {
                // Unsubscribing first stops later changes in the old collection from rebuilding
                // columns that now come from the new one.
                CollectionChangedEventManager.RemoveHandler(oldList, OnColumnsCollectionChanged);
            }

            // Before attaching, AssociatedObject is null, so this rebuild does nothing and
            // OnAttached builds the columns later.
            RegenerateColumns();

            if (newValue is INotifyCollectionChanged newList)
            {
                CollectionChangedEventManager.AddHandler(newList, OnColumnsCollectionChanged);
            }
        }

        /// <summary>
        /// Every kind of change, such as add, remove, move or reset, rebuilds all generated columns
        /// instead of patching one. This keeps the index passed to the factory equal to each
        /// entry's position.
        /// </summary>
        private void OnColumnsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            RegenerateColumns();
        }

        public IDataGridColumnFactory Factory
        {
            get { return (IDataGridColumnFactory)GetValue(FactoryProperty); }
            set { SetValue(FactoryProperty, value); }
        }

        private void OnFactoryChanged(IDataGridColumnFactory oldValue, IDataGridColumnFactory newValue)
        {
            RegenerateColumns();
        }

        protected override void OnAttached()
        {
            base.OnAttached();
            RegenerateColumns();
        }

        protected override void OnDetaching()
        {
            // Clearing happens while AssociatedObject is still set, because ClearGeneratedColumns
            // does nothing when it is null.
            ClearGeneratedColumns();

            base.OnDetaching();
        }

        private void RegenerateColumns()
        {
            ClearGeneratedColumns();
            AddGeneratedColumns();
        }

        private void ClearGeneratedColumns()
        {
            if (AssociatedObject != null)
            {
                // The loop walks backwards so RemoveAt does not shift indexes still to be checked.
                // For example, with columns [manual, generated, generated], indexes 2 and then 1
                // are removed and index 0 stays.
                for (int columnIndex = AssociatedObject.Columns.Count - 1; columnIndex >= 0; columnIndex--)
                {
                    if (GetIsGenerated(AssociatedObject.Columns[columnIndex]))
                    {
                        AssociatedObject.Columns.RemoveAt(columnIndex);
                    }
                }
            }
        }

        private void AddGeneratedColumns()
        {
            // If the grid, Columns or Factory is missing, a rebuild leaves only the non-generated
            // columns.
            if ((AssociatedObject != null) && (Columns != null) && (Factory != null))
            {
                // The factory index counts positions in Columns from 0, not positions in the grid.
                // With 2 hand-declared columns and 3 entries, the factory gets 0, 1 and 2, and
                // those columns land at grid positions 2 to 4.
                var columnIndex = 0;

                foreach (var column in Columns)
                {
                    var dataGridColumn = Factory.Create(column, columnIndex);

                    // This mark is the only thing that lets the next rebuild or a detach find and
                    // remove the column.
                    SetIsGenerated(dataGridColumn, true);

                    AssociatedObject.Columns.Add(dataGridColumn);

                    columnIndex++;
                }
            }
        }
    }
}
