/*
 * Implements a WPF date-time range picker: a popup with three side-by-side calendars showing
 * consecutive months, plus start and end date-time editors. The popup edits a pending range
 * (_InputStartDate/_InputEndDate) that is committed to Value only when Apply runs. Clicks and
 * drags on calendar day buttons are caught in the preview mouse handlers, turned into the pending
 * range, and written to the editors while _IsCalendarUpdating is set. Typing in an editor copies
 * both editors into the pending range and redraws the calendars. Template parts are looked up in
 * OnApplyTemplate, and every handler first tolerates a missing part.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;


using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    [TemplatePart(Name = "PART_CalendarLeft", Type = typeof(Calendar))]
    [TemplatePart(Name = "PART_CalendarMiddle", Type = typeof(Calendar))]
    [TemplatePart(Name = "PART_CalendarRight", Type = typeof(Calendar))]
    [TemplatePart(Name = "PART_StartDateEditor", Type = typeof(DateTimeUpDown))]
    [TemplatePart(Name = "PART_EndDateEditor", Type = typeof(DateTimeUpDown))]
    public class DateTimeRangePicker : DateRangePickerBase<DateTimeRange>
    {
        /// <summary>
        /// A template part name constant used to reference the part when the template is applied.
        /// </summary>
        public const string PART_CalendarLeft = "PART_CalendarLeft";

        /// <summary>
        /// A template part name constant used to reference the part when the template is applied.
        /// </summary>
        public const string PART_CalendarMiddle = "PART_CalendarMiddle";

        /// <summary>
        /// A template part name constant used to reference the part when the template is applied.
        /// </summary>
        public const string PART_CalendarRight = "PART_CalendarRight";

        /// <summary>
        /// A template part name constant used to reference the part when the template is applied.
        /// </summary>
        public const string PART_StartDateEditor = "PART_StartDateEditor";

        /// <summary>
        /// A template part name constant used to reference the part when the template is applied.
        /// </summary>
        public const string PART_EndDateEditor = "PART_EndDateEditor";

        /// <summary>
        /// Command handler for clearing dates.
        /// </summary>
        public static readonly RoutedCommand ClearCommand = new RoutedCommand("Clear", typeof(DateRangePicker));

        /// <summary>
        /// Command handler for set the end date to today.
        /// </summary>
        public static readonly RoutedCommand SetEndDateToTodayCommand = new RoutedCommand("SetEndDateToToday", typeof(DateRangePicker));

        #region Fields

        /// <summary>
        /// Template parts, re-read on each template application; they are null until then, or when
        /// the template omits a part.
        /// </summary>
        private Calendar _CalendarLeft = null;
        private Calendar _CalendarMiddle = null;
        private Calendar _CalendarRight = null;
        private DateTimeUpDown _StartDateEditor = null;
        private DateTimeUpDown _EndDateEditor = null;

        /// <summary>
        /// Determines whether or not the calendar dates are being updated internally.
        /// </summary>
        private bool _IsCalendarUpdating = false;

        /// <summary>
        /// Determines whether or not the editor values are being updated internally.
        /// </summary>
        private bool _IsEditorUpdating = false;

        /// <summary>
        /// Pending range edited in the popup, separate from Value; OnExecutedApply commits it, and
        /// only once both are set and start is not after end.
        /// </summary>
        private DateTime? _InputStartDate = null;
        private DateTime? _InputEndDate = null;
        /// <summary>
        /// Day under the pressed mouse button; non-null only while a press that began on a day
        /// button is active, and it gates the move and up handlers.
        /// </summary>
        private DateTime? _MouseDownDate = null;
        /// <summary>
        /// Ordered bounds of the current drag: start is the earlier of the press day and the
        /// hovered day, end the later.
        /// </summary>
        private DateTime? _MouseStartDate = null;
        private DateTime? _MouseEndDate = null;

        #endregion

        /// <summary>
        /// Read-only property whose change callback moves keyboard focus to the matching editor, so
        /// setting it in code switches which editor the next calendar click fills.
        /// </summary>
        private static readonly DependencyPropertyKey IsStartDateFocusedPropertyKey = DependencyProperty.RegisterReadOnly("IsStartDateFocused", typeof(bool), typeof(DateTimeRangePicker), new FrameworkPropertyMetadata(false, (d, e) => ((DateTimeRangePicker)d).OnIsStartDateFocusedChanged((bool)e.OldValue, (bool)e.NewValue)));

        /// <summary>
        /// Identifies the <see cref="IsStartDateFocused"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsStartDateFocusedProperty = IsStartDateFocusedPropertyKey.DependencyProperty;

        /// <summary>
        /// Validity flags written only by ValidateDates; both default to false, so an empty popup
        /// shows both dates as invalid.
        /// </summary>
        private static readonly DependencyPropertyKey IsStartDateValidPropertyKey = DependencyProperty.RegisterReadOnly("IsStartDateValid", typeof(bool), typeof(DateTimeRangePicker), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="IsStartDateValid"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsStartDateValidProperty = IsStartDateValidPropertyKey.DependencyProperty;

        private static readonly DependencyPropertyKey IsEndDateValidPropertyKey = DependencyProperty.RegisterReadOnly("IsEndDateValid", typeof(bool), typeof(DateTimeRangePicker), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="IsEndDateValid"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsEndDateValidProperty = IsEndDateValidPropertyKey.DependencyProperty;

        /// <summary>
        /// Identifies the <see cref="PopupPlacement"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty PopupPlacementProperty = DependencyProperty.Register("PopupPlacement", typeof(DateRangePickerPopupPlacement), typeof(DateTimeRangePicker), new FrameworkPropertyMetadata(DateRangePickerPopupPlacement.Right));

        /// <summary>
        /// Identifies the <see cref="ShowClear"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ShowClearProperty = DependencyProperty.Register("ShowClear", typeof(bool), typeof(DateTimeRangePicker), new UIPropertyMetadata(false));

        /// <summary>
        /// Initializes a new instance of the <see cref="DateTimeRangePicker"/> class.
        /// </summary>
        public DateTimeRangePicker()
        {
        }

        /// <summary>
        /// Iniitializes static members of the <see cref="DateTimeRangePicker"/> class.
        /// </summary>
        static DateTimeRangePicker()
        {
            // Class-level command bindings apply to every instance without per-instance setup;
            // Clear and SetEndDateToToday can always execute.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DateTimeRangePicker), new FrameworkPropertyMetadata(typeof(DateTimeRangePicker)));
            CommandManager.RegisterClassCommandBinding(typeof(DateTimeRangePicker), new CommandBinding(ClearCommand, (s, e) => ((DateTimeRangePicker)s).OnExecutedClear(e), (s, e) => ((DateTimeRangePicker)s).OnCanExecuteClear(e)));
            CommandManager.RegisterClassCommandBinding(typeof(DateTimeRangePicker), new CommandBinding(SetEndDateToTodayCommand, (s, e) => ((DateTimeRangePicker)s).OnExecutedSetEndDateToToday(e), (s, e) => ((DateTimeRangePicker)s).OnCanExecuteSetEndDateToToday(e)));
        }

        #region Properties

        /// <summary>
        /// Gets whether or not the StartDate editor is in focus.
        /// </summary>
        public bool IsStartDateFocused
        {
            get { return Conversions.ToBoolean(GetValue(IsStartDateFocusedProperty)); }
            protected set { SetValue(IsStartDateFocusedPropertyKey, value); }
        }

        /// <summary>
        /// Focus travels both ways: OnDateEditorGotFocus sets the property from the real focus, and
        /// this callback focuses the editor for the new value. The IsFocused check stops the two
        /// from focusing the same editor again.
        /// </summary>
        protected virtual void OnIsStartDateFocusedChanged(bool oldValue, bool newValue)
        {
            var tb = newValue ? _StartDateEditor : _EndDateEditor;
            if (!tb.IsFocused)
                tb.Focus();
        }

        /// <summary>
        /// Gets whether or not the StartDate is in a valid state.
        /// </summary>
        public bool IsStartDateValid
        {
            get { return Conversions.ToBoolean(GetValue(IsStartDateValidProperty)); }
            protected set { SetValue(IsStartDateValidPropertyKey, value); }
        }

        /// <summary>
        /// Gets whether or not the EndDate is in a valid state.
        /// </summary>
        public bool IsEndDateValid
        {
            get { return Conversions.ToBoolean(GetValue(IsEndDateValidProperty)); }
            protected set { SetValue(IsEndDateValidPropertyKey, value); }
        }

        /// <summary>
        /// Gets or sets the position of the popup within the bounding rectangle of the parent window.
        /// </summary>
        public DateRangePickerPopupPlacement PopupPlacement
        {
            get { return (DateRangePickerPopupPlacement)GetValue(PopupPlacementProperty); }
            set { SetValue(PopupPlacementProperty, value); }
        }

        /// <summary>
        /// Gets or sets whether or not the Clear button is visible.
        /// </summary>
        public bool ShowClear
        {
            get { return (bool)GetValue(ShowClearProperty); }
            set { SetValue(ShowClearProperty, value); }
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Method that is called when the <see cref="DateRangePickerBase{T}.Value"/> property is changed.
        /// </summary>
        /// <param name="oldValue">The old value of the <see cref="DateTimeRangePicker.Value"/> property.</param>
        /// <param name="newValue">The new value of the <see cref="DateTimeRangePicker.Value"/> property.</param>
        protected override void OnValueChanged(DateTimeRange oldValue, DateTimeRange newValue)
        {
            // An empty range clears Text; otherwise both ends are formatted with FormatString, or
            // with the default DateTime format when it is null or empty.
            HasValue = !newValue.IsEmpty;
            if (newValue.IsEmpty)
            {
                Text = null;
            }
            else if (string.IsNullOrEmpty(FormatString))
            {
                Text = string.Format("{0} - {1}", newValue.StartDateTime, newValue.EndDateTime);
            }
            else
            {
                Text = string.Format("{0} - {1}", newValue.StartDateTime.ToString(FormatString), newValue.EndDateTime.ToString(FormatString));
            }
        }

        /// <summary>
        /// Builds the visual tree for the <see cref="DateRangePicker"/> when a new template is applied.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // Old handlers are detached before the part fields are overwritten; reversing the
            // order would leave handlers on the previous template's parts and lose the references
            // needed to remove them.
            base.OnApplyTemplate();

            // remove handlers
            UnregisterTemplateControls();

            // get parts
            _CalendarLeft = GetTemplateChild(PART_CalendarLeft) as Calendar;
            _CalendarMiddle = GetTemplateChild(PART_CalendarMiddle) as Calendar;
            _CalendarRight = GetTemplateChild(PART_CalendarRight) as Calendar;
            _StartDateEditor = GetTemplateChild(PART_StartDateEditor) as DateTimeUpDown;
            _EndDateEditor = GetTemplateChild(PART_EndDateEditor) as DateTimeUpDown;

            // setup handlers
            RegisterTemplateControls();
        }

        /// <summary>
        /// Unregister handlers and callbacks for template controls.
        /// </summary>
        private void UnregisterTemplateControls()
        {
            // Each part is checked for null because a template may omit it; the shown handlers are
            // removed from whatever parts the previous template supplied.
            if (Popup != null)
                Popup.CustomPopupPlacementCallback = null;

            if (_CalendarLeft != null)
            {
                _CalendarLeft.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                _CalendarLeft.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if (_CalendarMiddle != null)
            {
                _CalendarMiddle.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                _CalendarMiddle.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if (_CalendarRight != null)
            {
                _CalendarRight.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                _CalendarRight.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if (_StartDateEditor != null)
            {
                _StartDateEditor.ValueChanged -= OnDateEditorValueChanged;
                _StartDateEditor.GotFocus -= OnDateEditorGotFocus;
            }

            if (_EndDateEditor != null)
            {
                _EndDateEditor.ValueChanged -= OnDateEditorValueChanged;
                _EndDateEditor.GotFocus -= OnDateEditorGotFocus;
            }
        }

        /// <summary>
        /// Register handlers and callbacks for template controls.
        /// </summary>
        private void RegisterTemplateControls()
        {
            if (Popup != null)
                Popup.CustomPopupPlacementCallback = CustomPopupPlacement;

            if (_CalendarLeft != null)
            {
                // SingleRange mode lets UpdateCalendar add a contiguous range of days to
                // SelectedDates, so the same range shows on all three calendars.
                _CalendarLeft.SelectionMode = CalendarSelectionMode.SingleRange;
                _CalendarLeft.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                _CalendarLeft.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if (_CalendarMiddle != null)
            {
                _CalendarMiddle.SelectionMode = CalendarSelectionMode.SingleRange;
                _CalendarMiddle.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                _CalendarMiddle.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if (_CalendarRight != null)
            {
                _CalendarRight.SelectionMode = CalendarSelectionMode.SingleRange;
                _CalendarRight.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                _CalendarRight.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if (_StartDateEditor != null)
            {
                _StartDateEditor.ValueChanged += OnDateEditorValueChanged;
                _StartDateEditor.GotFocus += OnDateEditorGotFocus;
            }

            if (_EndDateEditor != null)
            {
                _EndDateEditor.ValueChanged += OnDateEditorValueChanged;
                _EndDateEditor.GotFocus += OnDateEditorGotFocus;
            }
        }

        /// <summary>
        /// Calculates the popup placement position.
        /// </summary>
        /// <param name="popupSize">The Popup's calculated child size.</param>
        /// <param name="targetSize">The Popup's parent size.</param>
        /// <param name="offset">The offset corresponds to the relative displacement defined by the Popup's HorizontalOffset and VerticalOffset properties. This value is useful for accurate computation in RTL or mirrored mode.</param>
        /// <returns>A list of <see cref="CustomPopupPlacement"/> objects used by the Popup.</returns>
        protected CustomPopupPlacement[] CustomPopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            // y equals the target height, so the popup opens just below the picker; only x depends
            // on PopupPlacement, and any other placement keeps x at 0 (left edges aligned).
            double x = 0;
            double y = targetSize.Height;

            switch (PopupPlacement)
            {
                case DateRangePickerPopupPlacement.Right:
                    {
                        // Aligns right edges: a 600-wide popup under a 200-wide picker gets x =
                        // -600 + 200 = -400, so it extends to the left.
                        x = -popupSize.Width + targetSize.Width;
                        break;
                    }

                case DateRangePickerPopupPlacement.Center:
                    {
                        // Centres the popup on the picker: the same 600 and 200 widths give x =
                        // -400 / 2 = -200.
                        x = (-popupSize.Width + targetSize.Width) / 2;
                        break;
                    }
            }

            return new CustomPopupPlacement[]
            {
                new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal)
            };
        }

        protected override void OnExecutedApply(ExecutedRoutedEventArgs e)
        {
            // Relies on OnCanExecuteApply having checked that both pending dates are set; casting
            // a null nullable DateTime here would throw.
            Value = new DateTimeRange((DateTime)_InputStartDate, (DateTime)_InputEndDate);
            base.OnExecutedApply(e);
        }

        protected override void OnCanExecuteApply(CanExecuteRoutedEventArgs e)
        {
            // Apply is enabled only for a complete, ordered range; equal start and end are
            // allowed. OnPreviewMouseUp requeries this after each click or drag.
            e.CanExecute = _InputStartDate.HasValue && _InputEndDate.HasValue
                && DateTime.Compare(_InputStartDate.Value, _InputEndDate.Value) <= 0;
        }

        protected virtual void OnCanExecuteClear(CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        protected void OnExecutedClear(ExecutedRoutedEventArgs e)
        {
            // Setting Value to Empty runs OnValueChanged, which clears HasValue and Text.
            Value = DateTimeRange.Empty;
        }

        protected virtual void OnCanExecuteSetEndDateToToday(CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }

        protected void OnExecutedSetEndDateToToday(ExecutedRoutedEventArgs e)
        {
            // Uses the current time of day as well as the date. The editor's ValueChanged event
            // then updates the pending range and the calendars through OnDateEditorValueChanged.
            if (_EndDateEditor != null)
                _EndDateEditor.Value = DateTime.Now;
        }

        protected override void ResetPopup()
        {
            // All three calendars share the base class's min and max bounds, so none can browse
            // outside them.
            if (_CalendarLeft != null
                && _CalendarMiddle != null
                && _CalendarRight != null)
            {
                var minDate = GetMinimumDate();
                var maxDate = GetMaximumDate();
                _CalendarLeft.DisplayDateStart = minDate;
                _CalendarLeft.DisplayDateEnd = maxDate;
                _CalendarMiddle.DisplayDateStart = minDate;
                _CalendarMiddle.DisplayDateEnd = maxDate;
                _CalendarRight.DisplayDateStart = minDate;
                _CalendarRight.DisplayDateEnd = maxDate;
            }

            // Pending range fields are not written here; setting the editors raises ValueChanged,
            // and OnDateEditorValueChanged copies the editor values into
            // _InputStartDate/_InputEndDate.
            if (Value.IsEmpty)
            {
                ClearCalendar();
            }
            else
            {
                UpdateCalendar(Value.StartDateTime, Value.EndDateTime, true);
                UpdateEditors(Value.StartDateTime, Value.EndDateTime);
            }

            // Each popup reset starts with the start editor active, so the first calendar click
            // sets the start day.
            IsStartDateFocused = true;
            _StartDateEditor.Focus();
        }

        #endregion

        #region Calendar Events

        /// <summary>
        /// Nulling the editors also nulls the pending range through OnDateEditorValueChanged, so
        /// Apply becomes unavailable after a clear.
        /// </summary>
        protected void ClearCalendar()
        {
            if (_CalendarLeft != null
                && _CalendarMiddle != null
                && _CalendarRight != null)
            {
                ClearSelectedDates(_CalendarLeft, _CalendarMiddle, _CalendarRight);
                // Only the right calendar's display date is set; OnCalendarDisplayDateChanged
                // shifts the other two to the previous months.
                _CalendarRight.DisplayDate = DateTime.Now;
            }

            if (_StartDateEditor != null)
                _StartDateEditor.Value = null;

            if (_EndDateEditor != null)
                _EndDateEditor.Value = null;
        }

        /// <summary>
        /// Redraws the selection from scratch. Dates are normalised by GetValidDate first, so a
        /// one-sided range selects a single day. When updateDisplayDate is true, the right calendar
        /// scrolls to the end day, or to the lone day.
        /// </summary>
        protected void UpdateCalendar(DateTime? startDate, DateTime? endDate, bool updateDisplayDate)
        {
            if (_CalendarLeft != null
                && _CalendarMiddle != null
                && _CalendarRight != null)
            {
                // Clearing first matters: without it a shrinking range would leave old days
                // selected.
                ClearSelectedDates(_CalendarLeft, _CalendarMiddle, _CalendarRight);

                startDate = GetValidDate(startDate);
                endDate = GetValidDate(endDate);

                if (startDate.HasValue || endDate.HasValue)
                {
                    if (!startDate.HasValue || !endDate.HasValue)
                    {
                        // Whichever end is present is shown as a single selected day.
                        var date = !startDate.HasValue ? endDate.Value : startDate.Value;
                        _CalendarLeft.SelectedDates.Add(date);
                        _CalendarMiddle.SelectedDates.Add(date);
                        _CalendarRight.SelectedDates.Add(date);
                        if (updateDisplayDate)
                            _CalendarRight.DisplayDate = date;
                    }
                    else
                    {
                        // The same range goes into each calendar, so a range spanning several
                        // months shows its part in each visible month.
                        _CalendarLeft.SelectedDates.AddRange(startDate.Value, endDate.Value);
                        _CalendarMiddle.SelectedDates.AddRange(startDate.Value, endDate.Value);
                        _CalendarRight.SelectedDates.AddRange(startDate.Value, endDate.Value);
                        if (updateDisplayDate)
                            _CalendarRight.DisplayDate = endDate.Value;
                    }
                }
            }
        }

        /// <summary>
        /// Strips the time of day for calendar selection. Any date at or before 50 years before now
        /// becomes null and is treated as missing, so UpdateCalendar never selects it.
        /// </summary>
        private DateTime? GetValidDate(DateTime? targetDate)
        {
            if (targetDate == null)
                return targetDate;

            DateTime minDate = DateTime.Now.AddYears(-50);
            if (DateTime.Compare(targetDate.Value, minDate) <= 0)
                return null;

            return targetDate.Value.Date;
        }

        private void OnCalendarSelectedDatesChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        /// <summary>
        /// Skipped while UpdateCalendarFromMouse writes the editors; that method has already set
        /// the pending range, and reading the editors back would redo the redraw.
        /// </summary>
        private void OnDateEditorValueChanged(object sender, RoutedEventArgs e)
        {
            if (!_IsCalendarUpdating)
            {
                _IsEditorUpdating = true;

                // Both editors are read on either editor's change, so the pending range always
                // mirrors the editors after typing.
                _InputStartDate = _StartDateEditor.Value;
                _InputEndDate = _EndDateEditor.Value;

                // Passing true scrolls the calendars to the typed end date.
                UpdateCalendarFromInput(true);

                _IsEditorUpdating = false;
            }
        }

        private void UpdateEditors(DateTime? startDate, DateTime? endDate)
        {
            _StartDateEditor.Value = startDate;
            _EndDateEditor.Value = endDate;
        }

        private void UpdateCalendarFromInput(bool updateDisplayDate)
        {
            UpdateCalendar(_InputStartDate, _InputEndDate, updateDisplayDate);
            ValidateDates();
        }

        /// <summary>
        /// Start is valid when set. End is valid only when both are set and start is not after end.
        /// The condition groups as (end set &amp;&amp; start valid) because &amp;&amp; binds
        /// tighter than ?:.
        /// </summary>
        protected void ValidateDates()
        {
            IsStartDateValid = _InputStartDate.HasValue;
            IsEndDateValid = _InputEndDate.HasValue && IsStartDateValid ? DateTime.Compare(_InputStartDate.Value, _InputEndDate.Value) <= 0 : false;
        }

        /// <summary>
        /// Keeps the three calendars on consecutive months, with the right calendar's month as the
        /// anchor. If the left one is moved to March, the anchor becomes May, giving March, April
        /// and May. The anchor is then clamped so the left month is not before the minimum and the
        /// right month is not after the maximum.
        /// </summary>
        private void OnCalendarDisplayDateChanged(object sender, CalendarDateChangedEventArgs e)
        {
            // Stays at DateTime.MinValue only when the sender is none of the three calendars; the
            // minimum clamp below then lifts it.
            DateTime date = new DateTime();
            if (sender == _CalendarLeft)
                date = _CalendarLeft.DisplayDate.AddMonths(2);
            if (sender == _CalendarMiddle)
                date = _CalendarMiddle.DisplayDate.AddMonths(1);
            if (sender == _CalendarRight)
                date = _CalendarRight.DisplayDate;

            if (DateTime.Compare(date.AddMonths(-2), GetMinimumDate()) < 0)
                date = GetMinimumDate().AddMonths(2);

            if (DateTime.Compare(date, GetMaximumDate()) > 0)
                date = GetMaximumDate();

            // Setting each calendar's DisplayDate can raise this handler again for that calendar;
            // it computes the same anchor, so all three stay aligned.
            _CalendarLeft.DisplayDate = date.AddMonths(-2);
            _CalendarMiddle.DisplayDate = date.AddMonths(-1);
            _CalendarRight.DisplayDate = date;
        }

        #endregion

        #region Extensions

        protected void ClearSelectedDates(params Calendar[] calendars)
        {
            // With params, a call with no arguments passes an empty array, not null; only an
            // explicit null array reaches this throw.
            if (calendars == null)
                throw new ArgumentNullException("calendars");

            foreach (var cal in calendars)
                cal.SelectedDates.Clear();
        }

        #endregion

        #region Mouse Events

        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseDown(e);

            // Only presses on a calendar day button start a drag; other presses get a null date
            // and pass through unhandled to the editors and buttons.
            _MouseDownDate = GetDateFromSource(e.OriginalSource);
            _MouseStartDate = _MouseDownDate;
            _MouseEndDate = _MouseDownDate;
            if (_MouseStartDate != null)
            {
                UpdateCalendarFromMouse();
                // Marking the preview event handled keeps the Calendar's own click selection from
                // running, so selection comes only from UpdateCalendarFromMouse.
                e.Handled = true;
            }
        }

        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            base.OnPreviewMouseMove(e);

            // Acts only while a press that began on a day is held; hovering without a press does
            // nothing.
            if (_MouseDownDate != null)
            {
                var date = GetDateFromSource(e.OriginalSource);

                if (date != null)
                {
                    // no change
                    if (DateTime.Compare(date.GetValueOrDefault(), _MouseDownDate.GetValueOrDefault()) == 0
                        && DateTime.Compare(_MouseStartDate.GetValueOrDefault(), date.GetValueOrDefault()) == 0
                        && DateTime.Compare(_MouseEndDate.GetValueOrDefault(), date.GetValueOrDefault()) == 0)
                    {
                        e.Handled = true;
                        return;
                    }
                        
                    // Orders the drag bounds regardless of direction: pressing day 10 and moving
                    // to day 7 gives start 7, end 10; moving to day 14 gives start 10, end 14.
                    _MouseStartDate = DateTime.Compare(date.GetValueOrDefault(), _MouseDownDate.GetValueOrDefault()) < 0 ? date : _MouseDownDate;
                    _MouseEndDate = DateTime.Compare(date.GetValueOrDefault(), _MouseDownDate.GetValueOrDefault()) < 0 ? _MouseDownDate : date;
                        
                    UpdateCalendarFromMouse();
                }

                e.Handled = true;
            }
        }

        /// <summary>
        /// Turns the mouse state into a pending range. A drag over several days replaces the range
        /// and returns focus to the start editor. A single click fills whichever editor is focused,
        /// and focus alternates between the two editors.
        /// </summary>
        private void UpdateCalendarFromMouse()
        {
            bool focused = false;

            var start = _InputStartDate;
            var end = _InputEndDate;

            if (_MouseStartDate != null && _MouseEndDate != null && _MouseStartDate != _MouseEndDate)
            {
                _InputStartDate = _MouseStartDate;
                _InputEndDate = _MouseEndDate;
                focused = true;
            }
            else
            {
                // First click of a pair: start and end both become the clicked day, and focus
                // moves to the end editor.
                if (IsStartDateFocused)
                {
                    _InputStartDate = _MouseDownDate;
                    _InputEndDate = _MouseDownDate;
                    focused = false;
                }
                else
                {
                    // Second click: an earlier day than the current start becomes the new start
                    // and the old start becomes the end; otherwise the clicked day becomes the
                    // end. If the start is null the lifted comparison is false and only the end is
                    // set.
                    if (_MouseStartDate < _InputStartDate)
                    {
                        _InputEndDate = _InputStartDate;
                        _InputStartDate = _MouseDownDate;
                    }
                    else
                    {
                        _InputEndDate = _MouseDownDate;
                    }
                    focused = true;
                }
            }

            // Keeps the time of day already entered. If the previous start was at 08:30:00 and day
            // 12 is clicked, the new start is day 12 at 08:30:00. Milliseconds are dropped.
            if (start != null && _InputStartDate != null)
                _InputStartDate = new DateTime(_InputStartDate.Value.Year, _InputStartDate.Value.Month, _InputStartDate.Value.Day, start.Value.Hour, start.Value.Minute, start.Value.Second);
            
            if (end != null && _InputEndDate != null)
                _InputEndDate = new DateTime(_InputEndDate.Value.Year, _InputEndDate.Value.Month, _InputEndDate.Value.Day, end.Value.Hour, end.Value.Minute, end.Value.Second);

            // Suppresses OnDateEditorValueChanged while the editors are written, so the pending
            // range set above is not overwritten by reading the editors back.
            _IsCalendarUpdating = true;

            UpdateEditors(_InputStartDate, _InputEndDate);
            // false leaves the display months alone, because the user is clicking on days that are
            // already visible.
            UpdateCalendarFromInput(false);

            _IsCalendarUpdating = false;
            // Applied last so the focus change runs after the editors hold their new values.
            IsStartDateFocused = focused;
        }

        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseUp(e);
            if (_MouseDownDate != null)
            {
                _MouseDownDate = null;
                _MouseStartDate = null;
                _MouseEndDate = null;
                // Forces commands to requery, so Apply's availability reflects the range just
                // chosen.
                CommandManager.InvalidateRequerySuggested();
                e.Handled = true;
            }
        }

        /// <summary>
        /// Walks up from the hit element to the enclosing CalendarDayButton and uses its DateTime
        /// DataContext as the day. Any other source returns null.
        /// </summary>
        private DateTime? GetDateFromSource(object source)
        {
            var dependencyObject = source as DependencyObject;

            if (dependencyObject != null)
            {
                var dayButton = dependencyObject.FindParent<CalendarDayButton>(true);
                if (dayButton != null && dayButton.DataContext is DateTime)
                    return (DateTime)dayButton.DataContext;
            }

            return null;
        }

        #endregion

        #region Editor Events

        private void OnDateEditorGotFocus(object sender, RoutedEventArgs e)
        {
            // Clicking or tabbing into an editor decides which end the next single calendar click
            // fills.
            IsStartDateFocused = sender == _StartDateEditor;
        }

        #endregion
    }
}
