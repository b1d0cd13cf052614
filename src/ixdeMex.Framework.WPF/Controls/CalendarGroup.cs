using System;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Represents a control that displays multiple months in a calendar format, allowing users to select single
    /// or ranged dates.
    /// </summary>
    /// <remarks>Use CalendarGroup to display multiple months together and enable users to select a date or a
    /// date range. The control synchronizes navigation, selection, and display dates across all child calendars. It is
    /// suitable for scenarios such as booking systems, scheduling, or reporting where multi-month visibility and date
    /// range selection are required. All date and selection properties are fully bindable in XAML.</remarks>
    public class CalendarGroup : ItemsControl
    {

        /// <summary>
        /// Set while the group writes into its calendars, so the change events those writes raise
        /// are ignored.
        /// </summary>
        private bool _UpdatingDisplayDates;
        private bool _UpdatingSelectedDate;
        private bool _UpdatingSelectedDateRange;

        /// <summary>
        /// Anchor of the current drag. It is non-null only between a press on a day and the
        /// release; start and end are its ordered copy.
        /// </summary>
        private DateTime? _MouseDownDate;
        private DateTime? _MouseStartDate;
        private DateTime? _MouseEndDate;

        /// <summary>
        /// Constructor
        /// </summary>
        public CalendarGroup()
        {

        }

        static CalendarGroup()
        {
            // Makes the control look up a theme style keyed to CalendarGroup rather than
            // ItemsControl's.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(CalendarGroup), new FrameworkPropertyMetadata(typeof(CalendarGroup)));
        }

        #region Dependency Properties ( Registration )

        /// <summary>
        /// Identifies the dependency property that backs the CalendarCount property.
        /// </summary>
        public static readonly DependencyProperty CalendarCountProperty =
            DependencyProperty.Register("CalendarCount", typeof(int), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(default(int), OnCalendarCountChanged));

        /// <summary>
        /// Identifies the <see cref="MinDate"/> dependency property.
        /// </summary>
        /// <remarks>The <see cref="MinDate"/> property specifies the minimum date that can be selected or
        /// displayed in a calendar control. Use this dependency property to bind or set the earliest available date for
        /// user interaction.</remarks>
        public static readonly DependencyProperty MinDateProperty =
            DependencyProperty.Register("MinDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(DateTime.MinValue, OnMinDateChanged));

        /// <summary>
        /// Identifies the <see cref="MaxDate"/> dependency property.
        /// </summary>
        /// <remarks>Use MaxDateProperty to bind or set the maximum selectable date in a calendar control.
        /// This property is typically used in scenarios where date selection must be constrained to a specific range,
        /// such as bookings, reservations, or eligibility periods.</remarks>
        public static readonly DependencyProperty MaxDateProperty =
            DependencyProperty.Register("MaxDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(DateTime.MaxValue, OnMaxDateChanged));

        /// <summary>
        /// Identifies the <see cref="DisplayDate"/> dependency property.
        /// </summary>
        /// <remarks>Use the DisplayDateProperty to set or bind the date that appears as the initial
        /// focus in a calendar control. This is commonly used to control navigation in scenarios such as booking or
        /// scheduling interfaces.</remarks>
        public static readonly DependencyProperty DisplayDateProperty =
            DependencyProperty.Register("DisplayDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(null, OnDisplayDateChanged));


        /// <summary>
        /// Identifies the SelectedDate dependency property.
        /// </summary>
        public static readonly DependencyProperty SelectedDateProperty =
            DependencyProperty.Register("SelectedDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedDateChanged));

        /// <summary>
        /// Identifies the <see cref="SelectedStartDate"/> dependency property.
        /// </summary>
        /// <remarks>Use SelectedStartDateProperty to bind or access the start date in a DateTime range
        /// selection context. This property is typically used in scenarios such as booking or reporting interfaces where
        /// users select a range of dates.</remarks>
        public static readonly DependencyProperty SelectedStartDateProperty =
            DependencyProperty.Register("SelectedStartDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedStartDateChanged));


        /// <summary>
        /// Identifies the <see cref="SelectedEndDate"/> dependency property.
        /// </summary>
        /// <remarks>Use SelectedEndDateProperty to bind or access the end date in a selected date range
        /// within a date range selection control. This property is typically used in scenarios such as scheduling,
        /// booking, or reporting interfaces where users select a start and end date.</remarks>
        public static readonly DependencyProperty SelectedEndDateProperty =
            DependencyProperty.Register("SelectedEndDate", typeof(DateTime?), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedEndDateChanged));
        #endregion

        #region Dependency Properties

        /// <summary>
        /// Gets or sets the total number of month groups to display.
        /// </summary>
        /// <remarks>This property determines how many month groups are rendered in the control’s display.
        /// Changing the value recreates the month groups in the layout.</remarks>
        public int CalendarCount
        {
            get { return (int)this.GetValue(CalendarCountProperty); }
            set { this.SetValue(CalendarCountProperty, value); }
        }
        private static void OnCalendarCountChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnCalendarCountChanged((int)e.OldValue, (int)e.NewValue);
        }
        /// <summary>
        /// Rebuilds every calendar. A count of zero or less leaves the group empty. Display dates
        /// are laid out before the min/max limits are applied to the new calendars.
        /// </summary>
        private void OnCalendarCountChanged(int oldValue, int newValue)
        {
            this.Items.Clear();
            for (int i = 0; i <= newValue - 1; i++)
            {
                this.Items.Add(new Calendar());
            }
            var rightDate = GetDisplayDate();
            UpdateDisplayDates(rightDate);
            UpdateMinMaxDisplayDates();
        }


        /// <summary>
        /// Gets or sets the minimum date that can be selected in the control.
        /// </summary>
        /// <remarks>Dates earlier than the value of this property cannot be chosen. Set this property to
        /// restrict user selection to a specific range. If the property is not set, no minimum date restriction is
        /// applied.</remarks>
        public DateTime? MinDate
        {
            get { return (DateTime?)this.GetValue(MinDateProperty); }
            set { this.SetValue(MinDateProperty, value); }
        }
        private static void OnMinDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnMinDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnMinDateChanged(DateTime? oldValue, DateTime? newValue)
        {
            UpdateMinMaxDisplayDates();
        }

        /// <summary>
        /// Gets or sets the maximum date that can be selected in the calendar.
        /// </summary>
        /// <remarks>Only dates on or before this value can be selected by the user. The default
        /// value is the largest possible date. Setting this property updates the selectable range of
        /// dates displayed in the calendar.</remarks>
        public DateTime? MaxDate
        {
            get { return (DateTime?)this.GetValue(MaxDateProperty); }
            set { this.SetValue(MaxDateProperty, value); }
        }
        private static void OnMaxDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnMaxDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnMaxDateChanged(DateTime? oldValue, DateTime? newValue)
        {
            UpdateMinMaxDisplayDates();
        }

        /// <summary>
        /// Gets or sets the month to display in the calendar group.
        /// </summary>
        /// <remarks>If set to null, the calendar displays the current month.</remarks>
        public DateTime? DisplayDate
        {
            get { return (DateTime?)this.GetValue(DisplayDateProperty); }
            set { this.SetValue(DisplayDateProperty, value); }
        }
        private static void OnDisplayDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnDisplayDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnDisplayDateChanged(DateTime? oldValue, DateTime? newValue)
        {
            var rightDate = GetDisplayDate();
            UpdateDisplayDates(rightDate);
        }


        /// <summary>
        /// Gets or sets the currently selected date in the calendar control.
        /// </summary>
        /// <remarks>This property binds two-way by default.</remarks>
        public DateTime? SelectedDate
        {
            get { return (DateTime?)this.GetValue(SelectedDateProperty); }
            set { this.SetValue(SelectedDateProperty, value); }
        }
        private static void OnSelectedDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnSelectedDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnSelectedDateChanged(DateTime? oldValue, DateTime? newValue)
        {
        }

        /// <summary>
        /// Gets or sets the start date of the selected range in the date picker control.
        /// </summary>
        /// <remarks>Set this property to define the beginning of a selectable date range. Changes to this property
        /// automatically update the selection mode and internal range calculations.</remarks>
        public DateTime? SelectedStartDate
        {
            get { return (DateTime?)this.GetValue(SelectedStartDateProperty); }
            set { this.SetValue(SelectedStartDateProperty, value); }
        }
        private static void OnSelectedStartDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnSelectedStartDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnSelectedStartDateChanged(DateTime? oldValue, DateTime? newValue)
        {
            // The mode is applied to every calendar before the range is pushed to them.
            EnsureRangeSelectionMode();
            UpdateSelectionMode();
            UpdateSelectedDateRange();
        }



        /// <summary>
        /// Gets or sets the end date of the selected range.
        /// </summary>
        public DateTime? SelectedEndDate
        {
            get { return (DateTime?)this.GetValue(SelectedEndDateProperty); }
            set { this.SetValue(SelectedEndDateProperty, value); }
        }
        private static void OnSelectedEndDateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnSelectedEndDateChanged((DateTime?)e.OldValue, (DateTime?)e.NewValue);
        }
        protected virtual void OnSelectedEndDateChanged(DateTime? oldValue, DateTime? newValue)
        {
            EnsureRangeSelectionMode();
            UpdateSelectionMode();
            UpdateSelectedDateRange();
        }



        public static readonly DependencyProperty SelectionModeProperty =
            DependencyProperty.Register("SelectionMode", typeof(CalendarSelectionMode), typeof(CalendarGroup),
                new FrameworkPropertyMetadata(CalendarSelectionMode.SingleDate, OnSelectionModeChanged));

        public CalendarSelectionMode SelectionMode
        {
            get { return (CalendarSelectionMode)this.GetValue(SelectionModeProperty); }
            set { this.SetValue(SelectionModeProperty, value); }
        }
        private static void OnSelectionModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((CalendarGroup)d).OnSelectionModeChanged((CalendarSelectionMode)e.OldValue, (CalendarSelectionMode)e.NewValue);
        }
        protected virtual void OnSelectionModeChanged(CalendarSelectionMode oldValue, CalendarSelectionMode newValue)
        {
            UpdateSelectionMode();
        }





        #endregion

        protected DateTime GetDisplayDate()
        {
            // A null DisplayDate places the current month in the last calendar.
            return this.DisplayDate ?? DateTime.Now;
        }

        /// <summary>
        /// Used only when MinDate is explicitly null; the default is DateTime.MinValue, so an unset
        /// MinDate gives no lower limit.
        /// </summary>
        protected DateTime GetMinimumDate()
        {
            return this.MinDate ?? DateTime.Now;
        }

        /// <summary>
        /// Used only when MaxDate is explicitly null; then the current moment is the upper limit.
        /// </summary>
        protected DateTime GetMaximumDate()
        {
            return this.MaxDate ?? DateTime.Now;
        }

        /// <summary>
        /// Runs when the user navigates one calendar. Its index gives how many months it sits
        /// before the last calendar, and all calendars are realigned from that. With three
        /// calendars, moving the first (index 0) to June gives a right date of August. The flag
        /// skips the events raised by UpdateDisplayDates itself, which would otherwise re-enter
        /// here for every calendar.
        /// </summary>
        private void OnCalendarDisplayDateChanged(object sender, CalendarDateChangedEventArgs e)
        {
            if (!_UpdatingDisplayDates)
            {
                var calendarCurrent = (Calendar)sender;
                var indexCalendar = this.Items.IndexOf(sender);
                var monthDiff = Items.Count - 1 - indexCalendar;
                var rightDate = calendarCurrent.DisplayDate.AddMonths(monthDiff);
                this.UpdateDisplayDates(rightDate);
            }
        }

        /// <summary>
        /// Only range mode is mirrored across calendars. If the sender's selection is empty, the
        /// start and end dates are kept, and the other calendars are redrawn from them.
        /// </summary>
        private void OnCalendarSelectedDatesChanged(object sender, SelectionChangedEventArgs e)
        {
            if (SelectionMode == CalendarSelectionMode.SingleRange && !_UpdatingSelectedDateRange)
            {
                var cal = (Calendar)sender;
                // Set while both bounds are written, so the property callbacks do not push a range
                // made of one new bound and one old one.
                _UpdatingSelectedDateRange = true;
                if (cal.SelectedDates.Count >= 1)
                {
                    SelectedStartDate = cal.SelectedDates.First();
                    SelectedEndDate = cal.SelectedDates.Last();
                }
                _UpdatingSelectedDateRange = false;
                // The sender is passed so its own selection is not cleared and rebuilt while it is
                // still raising this event.
                UpdateSelectedDateRange(sender);
            }
        }

        /// <summary>
        /// Copies SelectedStartDate..SelectedEndDate into every calendar except source, which
        /// already shows the selection the user made. If either bound is null, the calendars are
        /// left cleared. The flag stops the SelectedDatesChanged events raised by Clear and
        /// AddRange from coming back through OnCalendarSelectedDatesChanged.
        /// </summary>
        private void UpdateSelectedDateRange(object source = null)
        {
            if (!_UpdatingSelectedDateRange)
            {
                _UpdatingSelectedDateRange = true;
                foreach (var calendarItem in Items)
                {
                    var calendar = (Calendar)calendarItem;
                    if (calendar != source)
                    {
                        calendar.SelectedDates.Clear();
                        if (SelectedStartDate != null && SelectedEndDate != null)
                        {
                            calendar.SelectedDates.AddRange(SelectedStartDate.Value, SelectedEndDate.Value);
                        }
                    }
                }
                _UpdatingSelectedDateRange = false;
            }
        }

        /// <summary>
        /// rightDate is the month shown by the last calendar; each earlier calendar shows one month
        /// before the next. The maximum check runs after the minimum check, so when both limits
        /// apply, the maximum wins.
        /// </summary>
        private void UpdateDisplayDates(DateTime rightDate)
        {
            var minimumDate = GetMinimumDate();
            var maximumDate = GetMaximumDate();
            var monthDiff = Items.Count - 1;
            // The first calendar shows rightDate minus (Items.Count - 1) months. If that falls
            // before the minimum date, the group is pushed forward. With three calendars and a
            // minimum in March, a right date of April becomes May.
            if (DateTime.Compare(rightDate.AddMonths(-monthDiff), minimumDate) < 0)
            {
                rightDate = minimumDate.AddMonths(monthDiff);
            }
            if (DateTime.Compare(rightDate, maximumDate) > 0)
            {
                rightDate = maximumDate;
            }
            // Assigning DisplayDate raises DisplayDateChanged on every calendar; the flag keeps
            // OnCalendarDisplayDateChanged from treating those as user navigation.
            _UpdatingDisplayDates = true;
            for (int i = 0; i <= Items.Count - 1; i ++)
            {
                var calendar = (Calendar)Items[i];
                var currentMonthDiff = Items.Count - 1 - i ;
                calendar.DisplayDate = rightDate.AddMonths(-currentMonthDiff);
            }
            _UpdatingDisplayDates = false;
        }

        private void EnsureRangeSelectionMode()
        {
            if (SelectionMode == CalendarSelectionMode.SingleDate && SelectedStartDate != null && SelectedEndDate != null
                && SelectedStartDate.Value.Date != SelectedEndDate.Value.Date)
            {
                // Switching a calendar's mode clears its dates and raises SelectedDatesChanged; the
                // flag keeps that from pushing the range into calendars still in single-date mode.
                _UpdatingSelectedDateRange = true;
                SetCurrentValue(SelectionModeProperty, CalendarSelectionMode.SingleRange);
                _UpdatingSelectedDateRange = false;
            }
        }

        private void UpdateSelectionMode()
        {
            foreach (Calendar calendar in Items)
            {
                calendar.SelectionMode = SelectionMode;
            }
        }

        /// <summary>
        /// DisplayDateStart and DisplayDateEnd limit which dates each calendar can show and
        /// navigate to.
        /// </summary>
        private void UpdateMinMaxDisplayDates()
        {
            var minimumDate = GetMinimumDate();
            var maximumDate = GetMaximumDate();
            foreach (Calendar calendar in Items)
            {
                calendar.DisplayDateStart = minimumDate;
                calendar.DisplayDateEnd = maximumDate;
            }
        }

        private void UpdateSelectedDate()
        {
            _UpdatingSelectedDate = true;
            foreach (Calendar calendar in Items)
            {
                calendar.SelectedDate = SelectedDate;
            }
            _UpdatingSelectedDate = false;
        }

        /// <summary>
        /// Calendars are used directly as containers, so Items holds the live calendars that the
        /// update methods cast and change.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is Calendar;
        }

        /// <summary>
        /// Only used for items that are not already calendars.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new Calendar();
        }

        /// <summary>
        /// Each calendar receives the current selection mode and reports navigation and selection
        /// back to the group.
        /// </summary>
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            var calendar = (Calendar)element;
            calendar.SelectionMode = SelectionMode;
            calendar.DisplayDateChanged += OnCalendarDisplayDateChanged;
            calendar.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
        }

        /// <summary>
        /// Detached so calendars removed by a rebuild no longer feed into the group.
        /// </summary>
        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, item);
            var calendar = (Calendar)element;
            calendar.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            calendar.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
        }

        /// <summary>
        /// Fires once per Add during a rebuild, so the button layout is recomputed each time.
        /// </summary>
        protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            UpdateCalendarButtons();
        }

        /// <summary>
        /// Only the outer calendars navigate: the first goes back, the last goes forward, and a
        /// single calendar does both. Any navigation realigns the whole group through
        /// OnCalendarDisplayDateChanged. This runs on each item change, so the layout is correct
        /// after the last Add.
        /// </summary>
        private void UpdateCalendarButtons()
        {
            for (int i = 0; i <= Items.Count - 1; i++)
            {
                var calendar = (Calendar)Items[i];
                if (i == 0)
                {
                    //For the first Calendar, allow previous navigation if there are two or more items
                    if (Items.Count == 1)
                    {
                        calendar.NavButtonsDisplay = CalendarNavButtonsDisplay.BackForward;
                    }
                    else
                    {
                        calendar.NavButtonsDisplay = CalendarNavButtonsDisplay.Back;
                    }
                }
                else if (i == Items.Count - 1)
                {
                    //For the last Calendar, allow the next navigation
                    calendar.NavButtonsDisplay = CalendarNavButtonsDisplay.Forward;
                }
                else
                {
                    //For all others, hide the calendar navigation buttons
                    calendar.NavButtonsDisplay = CalendarNavButtonsDisplay.None;
                }
            }
        }

        /// <summary>
        /// In range mode a press on a day button starts a drag anchored at that date. Marking it
        /// handled keeps the Calendar's own click handling out. A press elsewhere, such as on a
        /// navigation button, leaves the anchor null and passes through.
        /// </summary>
        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);
            if (SelectionMode == CalendarSelectionMode.SingleRange)
            {
                this._MouseDownDate = GetDateFromSource(e.OriginalSource);
                this._MouseStartDate = _MouseDownDate;
                this._MouseEndDate = _MouseDownDate;
                if (_MouseStartDate != null)
                {
                    UpdateCalendarFromMouse();
                    Mouse.Capture(this, CaptureMode.SubTree);
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Start and end are kept in order: dragging before the anchor makes the hovered date the
        /// start and the anchor the end. Moves over non-day elements keep the last range but are
        /// still handled while a drag is active.
        /// </summary>
        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            base.OnPreviewMouseMove(e);
            if (_MouseDownDate != null)
            {
                var newDate = GetDateFromSource(e.OriginalSource);
                if (newDate != null)
                {
                    // Pointer still on the anchor with a one-day range already set: nothing to
                    // update.
                    if ((newDate== this._MouseDownDate && _MouseStartDate == newDate && _MouseEndDate == newDate) == true)
                    {
                        e.Handled = true;
                        return;
                    }
                    else if (newDate < _MouseDownDate)
                    {
                        _MouseStartDate = newDate;
                        _MouseEndDate = this._MouseDownDate;
                    }
                    else
                    {
                        _MouseStartDate = _MouseDownDate;
                        _MouseEndDate = newDate;
                    }
                    UpdateCalendarFromMouse();
                }
                e.Handled = true;
            }
        }

        //Clear mouse drag when mouse up event is raised.
        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseUp(e);
            if (_MouseDownDate != null)
            {
                _MouseDownDate = null;
                _MouseStartDate = null;
                _MouseEndDate = null;
                ReleaseMouseCapture();
                CommandManager.InvalidateRequerySuggested();
                e.Handled = true;
            }
        }

        /// <summary>
        /// The original source is usually an element inside the day button, so the search goes up
        /// to the CalendarDayButton, whose DataContext holds its date. Returns null for anything
        /// that is not a day.
        /// </summary>
        private DateTime? GetDateFromSource(object source)
        {
            if (source is DependencyObject)
            {
                var dependencyObject = (DependencyObject)source;
                var calendarDayButton = TreeHelper.FindParent<CalendarDayButton>(dependencyObject, true, null);
                if (calendarDayButton != null && calendarDayButton.DataContext is DateTime)
                {
                    return (DateTime)calendarDayButton.DataContext;
                }
            }
            return null;
        }

        /// <summary>
        /// Both bounds are set under the flag, then every calendar, including the one under the
        /// pointer, is refreshed once from the finished range.
        /// </summary>
        private void UpdateCalendarFromMouse()
        {
            _UpdatingSelectedDateRange = true;
            // Update calendar dates
            SelectedStartDate = _MouseStartDate;
            SelectedEndDate = _MouseEndDate;
            _UpdatingSelectedDateRange = false;
            UpdateSelectedDateRange();
        }




    }

}
