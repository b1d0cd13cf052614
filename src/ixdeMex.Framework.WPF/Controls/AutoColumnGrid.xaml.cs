/*
 * Lays its children out in a single row: on each measure pass where the child count has changed,
 * it rebuilds one column per child, sizes every column to its content except the last, and gives
 * the last the remaining width.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class AutoColumnGrid : Grid
    {
        public AutoColumnGrid() : base()
        {
        }

        private int _PreviousChildrenCount;

        protected override Size MeasureOverride(Size constraint)
        {
            UpdateColumns(constraint);
            return base.MeasureOverride(constraint);
        }

        protected void UpdateColumns(Size constraint)
        {
            // Only a change in count triggers a rebuild, so reordering children without changing
            // the count leaves their Grid.Column values as they were.
            if (Children.Count != _PreviousChildrenCount)
            {
                RowDefinitions.Clear();
                ColumnDefinitions.Clear();
                for (int i = 0, loopTo = Children.Count - 1; i <= loopTo; i++)
                {
                    var colDef = new ColumnDefinition();
                    if (i == Children.Count - 1)
                    {
                        colDef.Width = new GridLength(1.0d, GridUnitType.Star);
                    }
                    else
                    {
                        colDef.Width = GridLength.Auto;
                    }

                    ColumnDefinitions.Add(colDef);
                    ((FrameworkElement)Children[i]).SetValue(Grid.ColumnProperty, i);
                }

                _PreviousChildrenCount = Children.Count;
            }
        }
    }
}
