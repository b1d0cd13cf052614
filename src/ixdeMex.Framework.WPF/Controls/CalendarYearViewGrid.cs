/*
 * Lays out a year view as a grid of three rows by four columns, twelve equal cells by default.
 * ItemWidth and ItemHeight apply one GridLength to every column or row: the static change callback
 * registered with each property casts the sender and forwards the old and new values to a
 * protected virtual method, which subclasses can override to size cells differently.
 */
using System.Windows;
using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{
    public class CalendarYearViewGrid : Grid
    {
        /// <summary>
        /// The 1-star default equals a fresh ColumnDefinition's width, so layout is unchanged until
        /// a value is set; 80 pixels makes each of the four columns 80 wide, 320 in total.
        /// </summary>
        public static readonly DependencyProperty ItemWidthProperty = DependencyProperty.Register("ItemWidth", typeof(GridLength), typeof(CalendarYearViewGrid), new UIPropertyMetadata(new GridLength(1.0, GridUnitType.Star), OnItemWidthChanged));

        public static readonly DependencyProperty ItemHeightProperty = DependencyProperty.Register("ItemHeight", typeof(GridLength), typeof(CalendarYearViewGrid), new UIPropertyMetadata(new GridLength(1.0, GridUnitType.Star), OnItemHeightChanged));

        public CalendarYearViewGrid()
        {
            // Bounds are inclusive: 0..2 gives three rows and 0..3 gives four columns.
            for (int i = 0, loopTo = 2; i <= loopTo; i++)
                RowDefinitions.Add(new RowDefinition());
            for (int i = 0, loopTo1 = 3; i <= loopTo1; i++)
                ColumnDefinitions.Add(new ColumnDefinition());
        }

        public GridLength ItemWidth
        {
            get
            {
                return (GridLength) GetValue(ItemWidthProperty);
            }

            set
            {
                SetValue(ItemWidthProperty, value);
            }
        }

        private static void OnItemWidthChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarYearViewGrid) d).OnItemWidthChanged((GridLength) e.OldValue, (GridLength) e.NewValue);
        }

        protected virtual void OnItemWidthChanged(GridLength oldValue, GridLength newValue)
        {
            foreach (var columnDef in ColumnDefinitions)
                columnDef.Width = newValue;
        }

        public GridLength ItemHeight
        {
            get
            {
                return (GridLength) GetValue(ItemHeightProperty);
            }

            set
            {
                SetValue(ItemHeightProperty, value);
            }
        }

        private static void OnItemHeightChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarYearViewGrid) d).OnItemHeightChanged((GridLength) e.OldValue, (GridLength) e.NewValue);
        }

        protected virtual void OnItemHeightChanged(GridLength oldValue, GridLength newValue)
        {
            // Overwrites every row's height, including any value set directly on a RowDefinition
            // before.
            foreach (var rowDef in RowDefinitions)
                rowDef.Height = newValue;
        }
    }
}
