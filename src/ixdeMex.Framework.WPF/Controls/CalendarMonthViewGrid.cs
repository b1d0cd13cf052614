/*
 * Lays out a calendar month as a seven-by-seven grid and wires selection handling into its day
 * buttons. DayWidth and DayHeight push one GridLength into every column or row. When a
 * CalendarDayButton enters or leaves the visual children, a CalendarDayButtonSelectionBehavior is
 * attached or detached, and its Owner is the Calendar ancestor looked up whenever the grid's own
 * visual parent changes.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Interactivity;


namespace ixdeMex.Framework.WPF.Controls
{
    public class CalendarMonthViewGrid : Grid
    {
        /// <summary>
        /// Calendar ancestor found in OnVisualParentChanged and handed to each behavior attached
        /// afterwards; buttons added earlier keep the value it held when they were added.
        /// </summary>
        private Calendar _Owner;
        /// <summary>
        /// The 1-star default equals a new ColumnDefinition's own width, so the change callback,
        /// which runs only on a change, never has to apply it; setting 40 pixels fixes every column
        /// at 40.
        /// </summary>
        public static readonly DependencyProperty DayWidthProperty = DependencyProperty.Register("DayWidth", typeof(GridLength), typeof(CalendarMonthViewGrid), new FrameworkPropertyMetadata(new GridLength(1.0, GridUnitType.Star), (d, e) => ((CalendarMonthViewGrid) d).OnDayWidthChanged((GridLength) e.OldValue, (GridLength) e.NewValue)));

        public static readonly DependencyProperty DayHeightProperty = DependencyProperty.Register("DayHeight", typeof(GridLength), typeof(CalendarMonthViewGrid), new FrameworkPropertyMetadata(new GridLength(1.0, GridUnitType.Star), (d, e) => ((CalendarMonthViewGrid) d).OnDayHeightChanged((GridLength) e.OldValue, (GridLength) e.NewValue)));

        public CalendarMonthViewGrid()
        {
            // Create 7 rows and columns
            for (int i = 0, loopTo = 6; i <= loopTo; i++)
            {
                RowDefinitions.Add(new RowDefinition());
                ColumnDefinitions.Add(new ColumnDefinition());
            }
        }

        public GridLength DayWidth
        {
            get
            {
                return (GridLength) GetValue(DayWidthProperty);
            }

            set
            {
                SetValue(DayWidthProperty, value);
            }
        }

        protected virtual void OnDayWidthChanged(GridLength oldValue, GridLength newValue)
        {
            foreach (var columnDef in ColumnDefinitions)
                columnDef.Width = newValue;
        }

        public GridLength DayHeight
        {
            get
            {
                return (GridLength) GetValue(DayHeightProperty);
            }

            set
            {
                SetValue(DayHeightProperty, value);
            }
        }

        protected virtual void OnDayHeightChanged(GridLength oldValue, GridLength newValue)
        {
            foreach (var rowDef in RowDefinitions)
                rowDef.Height = newValue;
        }

        protected override void OnVisualChildrenChanged(DependencyObject visualAdded, DependencyObject visualRemoved)
        {
            // The two checks are independent and each acts only when its argument is a
            // CalendarDayButton, so a null argument matches neither.
            if (visualAdded is CalendarDayButton)
            {
                UpdateBehavior(visualAdded);
            }

            if (visualRemoved is CalendarDayButton)
            {
                RemoveBehavior(visualRemoved);
            }

            base.OnVisualChildrenChanged(visualAdded, visualRemoved);
        }

        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            base.OnVisualParentChanged(oldParent);
            // Runs after the base call so the lookup sees the new parent chain; behaviors already
            // on existing buttons are not updated here.
            _Owner = TreeHelper.FindParent<Calendar>(this, false, null);
        }

        private void UpdateBehavior(DependencyObject item)
        {
            var behaviorCollection = Interaction.GetBehaviors(item);
            CalendarDayButtonSelectionBehavior behavior = null;
            // Looks for an existing selection behavior first so a button added again does not get
            // a second one; only the first match is used.
            foreach (var itemloopVariable in behaviorCollection)
            {
                var tb = itemloopVariable;
                if (tb is CalendarDayButtonSelectionBehavior)

                {
                    behavior = (CalendarDayButtonSelectionBehavior) tb;
                    break;
                }
            }

            if (behavior is null)
            {
                behavior = new CalendarDayButtonSelectionBehavior();
                behaviorCollection.Add(behavior);
            }

            // Set on a reused behavior too, so it follows the current _Owner.
            behavior.Owner = _Owner;
        }

        private void RemoveBehavior(DependencyObject item)
        {
            var behaviorCollection = Interaction.GetBehaviors(item);
            // Walks backwards so RemoveAt does not shift the indices still to be visited; every
            // selection behavior goes, each with its Owner cleared first.
            for (int i = behaviorCollection.Count - 1, loopTo = 0; i >= loopTo; i -= 1)
            {
                if (behaviorCollection[i] is CalendarDayButtonSelectionBehavior)
                {
                    var behav = (CalendarDayButtonSelectionBehavior) behaviorCollection[i];
                    behav.Owner = null;
                    behaviorCollection.RemoveAt(i);
                }
            }
        }
    }
}
