/*
 * Marks a calendar day button as the start, end or inner day of a selected date range by setting
 * three attached bool properties on it. Every refresh runs through UpdateSelection: when the
 * button loads, when its data context changes, when a calendar is assigned to Owner, and when that
 * calendar's selected dates or display date change. Owner must be assigned from outside; until
 * then all three flags are written as false. Flags are set only in range selection modes with more
 * than one selected date, and only when the button's data context is a DateTime.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CalendarDayButtonSelectionBehavior : Behavior<CalendarDayButton>
    {
        /// <summary>
        /// The three attached flags default to false; each UpdateSelection call sets at most one of
        /// them to true and writes false to the others.
        /// </summary>
        public static readonly DependencyProperty IsSelectionStartProperty = DependencyProperty.RegisterAttached("IsSelectionStart", typeof(bool), typeof(CalendarDayButtonSelectionBehavior), new FrameworkPropertyMetadata(false));
        public static readonly DependencyProperty IsSelectionEndProperty = DependencyProperty.RegisterAttached("IsSelectionEnd", typeof(bool), typeof(CalendarDayButtonSelectionBehavior), new FrameworkPropertyMetadata(false));
        public static readonly DependencyProperty IsSelectionInnerProperty = DependencyProperty.RegisterAttached("IsSelectionInner", typeof(bool), typeof(CalendarDayButtonSelectionBehavior), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// The calendar whose events are subscribed. Change it only through Owner so the
        /// subscriptions move with it.
        /// </summary>
        private Calendar _Owner;

        public static bool GetIsSelectionStart(DependencyObject d)
        {
            return (bool)d.GetValue(IsSelectionStartProperty);
        }

        public static void SetIsSelectionStart(DependencyObject d, bool value)
        {
            d.SetValue(IsSelectionStartProperty, value);
        }

        public static bool GetIsSelectionEnd(DependencyObject d)
        {
            return (bool)d.GetValue(IsSelectionEndProperty);
        }

        public static void SetIsSelectionEnd(DependencyObject d, bool value)
        {
            d.SetValue(IsSelectionEndProperty, value);
        }

        public static bool GetIsSelectionInner(DependencyObject d)
        {
            return (bool)d.GetValue(IsSelectionInnerProperty);
        }

        public static void SetIsSelectionInner(DependencyObject d, bool value)
        {
            d.SetValue(IsSelectionInnerProperty, value);
        }

        public Calendar Owner
        {
            get { return _Owner; }
            set
            {
                // Assigning the same calendar again does nothing, so its handlers are never added
                // twice.
                if (_Owner != value)
                {
                    var oldValue = _Owner;
                    _Owner = value;

                    OnOwnerUpdated(oldValue, value);
                }
            }
        }

        /// <summary>
        /// Both button events trigger a refresh; the calendar's own events are hooked separately in
        /// OnOwnerUpdated.
        /// </summary>
        protected override void OnAttached()
        {
            base.OnAttached();

            AssociatedObject.Loaded += OnAssociatedObjectLoaded;
            AssociatedObject.DataContextChanged += OnDataContextChanged;
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();

            AssociatedObject.Loaded -= OnAssociatedObjectLoaded;
            AssociatedObject.DataContextChanged -= OnDataContextChanged;
        }

        private void OnAssociatedObjectLoaded(object sender, RoutedEventArgs e)
        {
            UpdateSelection();
        }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            UpdateSelection();
        }

        /// <summary>
        /// Handlers on the old calendar are removed before the refresh, so the flags reflect only
        /// the new owner; when newValue is null, UpdateSelection writes false to all three flags.
        /// </summary>
        private void OnOwnerUpdated(Calendar oldValue, Calendar newValue)
        {
            if (oldValue != null)
            {
                oldValue.SelectedDatesChanged -= OnSelectedDatesChanged;
                oldValue.DisplayDateChanged -= OnDisplayDateChanged;
            }

            UpdateSelection();

            if (newValue != null)
            {
                newValue.SelectedDatesChanged += OnSelectedDatesChanged;
                newValue.DisplayDateChanged += OnDisplayDateChanged;
            }
        }

        private void OnSelectedDatesChanged(object sender, SelectionChangedEventArgs e)
        {
            UpdateSelection();
        }

        private void OnDisplayDateChanged(object sender, CalendarDateChangedEventArgs e)
        {
            UpdateSelection();
        }
        
        /// <summary>
        /// Returns true only when a calendar is set, its mode is SingleRange or MultipleRange, more
        /// than one date is selected, and the button's data context is a DateTime. For example, a
        /// single picked date in SingleRange returns false, so that lone day gets no flag.
        /// </summary>
        private bool CanUpdateSelection()
        {
            if (Owner != null)
            {
                if (Owner.SelectionMode == CalendarSelectionMode.SingleRange || Owner.SelectionMode == CalendarSelectionMode.MultipleRange)
                {
                    if (Owner.SelectedDates.Count > 1)
                    {
                        return (AssociatedObject.DataContext is DateTime);
                    }
                }
            }
            
            return false;
        }

        /// <summary>
        /// Computes the flags from scratch on every call and always writes all three, so a day that
        /// drops out of a range loses its earlier flag.
        /// </summary>
        private void UpdateSelection()
        {
            if (AssociatedObject != null)
            {
                bool isSelectionStart = false;
                bool isSelectionEnd = false;
                bool isSelectionInner = false;

                if (CanUpdateSelection() == true)
                {
                    DateTime targetDate = (DateTime)AssociatedObject.DataContext;
                    // IndexOf looks for an equal DateTime value; a date not in SelectedDates gives
                    // -1 and leaves every flag false.
                    int index = Owner.SelectedDates.IndexOf(targetDate);

                    if (index >= 0)
                    {
                        // Relies on each run being stored contiguously in SelectedDates, in either
                        // order, so the day before and the day after are found among the neighbours
                        // at index-1 and index+1. Start is tested first, so a selected day
                        // with no selected neighbour on either side is marked only as a start,
                        // never as an end.
                        bool hasPrevious = (index > 0 && IsPreviousDay(targetDate, Owner.SelectedDates[index - 1])) || (index < Owner.SelectedDates.Count - 1 && IsPreviousDay(targetDate, Owner.SelectedDates[index + 1]));
                        // Example with SelectedDates [10, 11, 12]: target 11 at index 1 sees 10
                        // and 12, so both tests pass and it is inner. Target 12 at index 2 finds
                        // 11 at index-1, which sets hasPrevious; it has no index+1 and 11 is not
                        // the next day, so it is an end.
                        bool hasNext = (index > 0 && IsNextDay(targetDate, Owner.SelectedDates[index - 1])) || (index < Owner.SelectedDates.Count - 1 && IsNextDay(targetDate, Owner.SelectedDates[index + 1]));

                        if (hasPrevious == false)
                        {
                            isSelectionStart = true;
                        }
                        else if (hasNext == false)
                        {
                            isSelectionEnd = true;
                        }
                        else
                        {
                            isSelectionInner = true;
                        }
                    }
                }

                SetIsSelectionStart(AssociatedObject, isSelectionStart);
                SetIsSelectionEnd(AssociatedObject, isSelectionEnd);
                SetIsSelectionInner(AssociatedObject, isSelectionInner);
            }
        }

        /// <summary>
        /// Compares only the Date parts, so time of day is ignored; AddDays(-1) on
        /// DateTime.MinValue throws ArgumentOutOfRangeException.
        /// </summary>
        private bool IsPreviousDay(DateTime targetDate, DateTime comparisonDate)
        {
            var SubDate = targetDate.AddDays(-1);

            return (DateTime.Compare(SubDate.Date, comparisonDate.Date) == 0);
        }

        /// <summary>
        /// Mirrors IsPreviousDay one day forward; AddDays(1) on DateTime.MaxValue throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private bool IsNextDay(DateTime targetDate, DateTime comparisonDate)
        {
            var AddDate = targetDate.AddDays(1);

            return (DateTime.Compare(AddDate.Date, comparisonDate.Date) == 0);
        }
    }
}
