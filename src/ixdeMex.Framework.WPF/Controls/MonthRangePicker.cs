/*
 * Implements a popup picker for a range of whole months. Three month calendars, showing the years
 * DisplayEndYear-2, DisplayEndYear-1 and DisplayEndYear, and two date editors all edit a pending
 * SelectedMonthRange. That selection is copied into Value only when Apply runs. Pressing, dragging
 * and releasing over month buttons sets the range, and single clicks alternate between start and
 * end according to IsStartDateFocused. Typing into the editors rebuilds the range.
 * _IsInternalUpdate keeps the editors and SelectedMonthRange from feeding changes back into each
 * other, and ResetPopup reloads all pending state from Value.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using ixdeMex.Framework.Core.Data;

    [TemplatePart(Name = PART_CalendarLeft, Type = typeof(MonthCalendar))]
    [TemplatePart(Name = PART_CalendarMiddle, Type = typeof(MonthCalendar))]
    [TemplatePart(Name = PART_CalendarRight, Type = typeof(MonthCalendar))]
    [TemplatePart(Name = PART_StartDateEditor, Type = typeof(DateTimeUpDown))]
    [TemplatePart(Name = PART_EndDateEditor, Type = typeof(DateTimeUpDown))]
    public class MonthRangePicker : DateRangePickerBase<MonthRange>
    {
        public const string PART_CalendarLeft = "PART_CalendarLeft";
        public const string PART_CalendarMiddle = "PART_CalendarMiddle";
        public const string PART_CalendarRight = "PART_CalendarRight";
        public const string PART_StartDateEditor = "PART_StartDateEditor";
        public const string PART_EndDateEditor = "PART_EndDateEditor";

        /// <summary>
        /// These fields are filled from the template in OnApplyTemplate. Any of them is null when
        /// the template lacks that part or supplies a control of another type.
        /// </summary>
        private MonthCalendar _CalendarLeft;
        private MonthCalendar _CalendarMiddle;
        private MonthCalendar _CalendarRight;
        private DateTimeUpDown _StartDateEditor;
        private DateTimeUpDown _EndDateEditor;
        /// <summary>
        /// Holds the month button under the last press inside this control. While it is non-null, a
        /// press or drag is in progress and mouse moves extend the selection.
        /// </summary>
        private MonthCalendarButton _MouseDownCalendarButton;
        /// <summary>
        /// Set while the editors and SelectedMonthRange are being written from each other. It stops
        /// the editor ValueChanged handler and UpdateDateEditors from re-entering one another.
        /// </summary>
        private bool _IsInternalUpdate;

        public MonthRangePicker()
        {
        }

        static MonthRangePicker()
        {
            // Makes the theme style keyed to this type apply, which is where the PART_ template
            // parts come from.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(typeof(MonthRangePicker)));
        }

        #region IsStartDateFocused dependency property

        /// <summary>
        /// Decides which end of the range the next calendar click sets. The change callback moves
        /// keyboard focus to the matching editor.
        /// </summary>
        private static readonly DependencyPropertyKey IsStartDateFocusedPropertyKey
            = DependencyProperty.RegisterReadOnly("IsStartDateFocused", typeof(bool), typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(false, (d, e) => ((MonthRangePicker)d).OnIsStartDateFocusedChanged((bool)e.OldValue, (bool)e.NewValue)));

        public static readonly DependencyProperty IsStartDateFocusedProperty
            = IsStartDateFocusedPropertyKey.DependencyProperty;

        public bool IsStartDateFocused
        {
            get => (bool)GetValue(IsStartDateFocusedProperty);
            protected set => SetValue(IsStartDateFocusedPropertyKey, value);
        }

        protected virtual void OnIsStartDateFocusedChanged(bool oldValue, bool newValue)
        {
            // True selects the start editor and false the end editor. The IsFocused check avoids
            // refocusing an editor whose own GotFocus caused this change.
            var editor = newValue ? _StartDateEditor : _EndDateEditor;
            if (!editor.IsFocused) editor.Focus();
        }

        #endregion
        #region IsStartDateValid dependency property

        /// <summary>
        /// Computed by ValidateDates and false whenever the start editor is empty.
        /// </summary>
        private static readonly DependencyPropertyKey IsStartDateValidPropertyKey
            = DependencyProperty.RegisterReadOnly("IsStartDateValid", typeof(bool), typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(false));

        public static readonly DependencyProperty IsStartDateValidProperty
            = IsStartDateValidPropertyKey.DependencyProperty;

        public bool IsStartDateValid
        {
            get => (bool)GetValue(IsStartDateValidProperty);
            protected set => SetValue(IsStartDateValidPropertyKey, value);
        }

        #endregion
        #region IsEndDateValid dependency property

        /// <summary>
        /// Computed by ValidateDates and false when the end editor is empty, or when a present
        /// start month is later than the end month.
        /// </summary>
        private static readonly DependencyPropertyKey IsEndDateValidPropertyKey
            = DependencyProperty.RegisterReadOnly("IsEndDateValid", typeof(bool), typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(false));

        public static readonly DependencyProperty IsEndDateValidProperty
            = IsEndDateValidPropertyKey.DependencyProperty;

        public bool IsEndDateValid
        {
            get => (bool)GetValue(IsEndDateValidProperty);
            protected set => SetValue(IsEndDateValidPropertyKey, value);
        }

        #endregion
        #region SelectedMonthRange dependency property

        /// <summary>
        /// The pending selection shown by the calendars and editors. The default value means empty,
        /// which disables Apply.
        /// </summary>
        public static readonly DependencyPropertyKey SelectedMonthRangePropertyKey
            = DependencyProperty.RegisterReadOnly("SelectedMonthRange", typeof(MonthRange), typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(default(MonthRange), (d, e) => ((MonthRangePicker)d).OnSelectedMonthRangeUpdated((MonthRange)e.OldValue, (MonthRange)e.NewValue)));

        public static readonly DependencyProperty SelectedMonthRangeProperty
            = SelectedMonthRangePropertyKey.DependencyProperty;

        public MonthRange SelectedMonthRange
        {
            get => (MonthRange)GetValue(SelectedMonthRangeProperty);
            private set => SetValue(SelectedMonthRangePropertyKey, value);
        }

        private void OnSelectedMonthRangeUpdated(MonthRange oldValue, MonthRange newValue)
        {
            UpdateDateEditors();
            // Makes WPF re-query command state so OnCanExecuteApply runs again and Apply follows
            // whether the selection is empty.
            CommandManager.InvalidateRequerySuggested();
        }

        #endregion
        #region DisplayEndYear dependency property

        /// <summary>
        /// The year shown in the right-hand calendar. Because the default is computed once, when
        /// the static field is initialised, it is the current year at that moment and not when each
        /// picker is created.
        /// </summary>
        public static readonly DependencyProperty DisplayEndYearProperty
            = DependencyProperty.Register("DisplayEndYear", typeof(int), typeof(MonthRangePicker),
                new FrameworkPropertyMetadata(DateTime.Now.Year,
                    FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    (d, e) => ((MonthRangePicker)d).OnDisplayEndYearUpdated((int)e.OldValue, (int)e.NewValue)));

        public int DisplayEndYear
        {
            get => (int)GetValue(DisplayEndYearProperty);
            set => SetValue(DisplayEndYearProperty, value);
        }

        private void OnDisplayEndYearUpdated(int oldValue, int newValue)
        {
            // Any change, whether from code, a binding or a scrolled calendar, realigns all three
            // calendars.
            UpdateCalendarDisplayYear();
        }

        #endregion

        protected override void ResetPopup()
        {
            // The selection is reset first because UpdateDisplayYear reads its end year. For a
            // Value ending in year Y, the calendars then show Y-2, Y-1 and Y.
            SelectedMonthRange = Value;
            UpdateDisplayYear();
            UpdateCalendarDisplayYear();
            // Called explicitly because when SelectedMonthRange already equals Value its change
            // callback does not run, so the editors would otherwise keep stale typed text.
            UpdateDateEditors();
            // Setting this to true means the next click starts a new range, and it focuses the
            // start editor.
            IsStartDateFocused = true;
        }

        protected override void OnValueChanged(MonthRange oldValue, MonthRange newValue)
        {
            // An empty range clears the text. Otherwise Text joins the start and end months with "
            // - ", each formatted with FormatString when one is set.
            HasValue = !newValue.IsEmpty;

            if (newValue.IsEmpty)
            {
                Text = null;
                return;
            }

            if (String.IsNullOrEmpty(FormatString))
                Text = $"{newValue.StartMonth} - {newValue.EndMonth}";
            else
                Text = $"{newValue.StartMonth.ToString(FormatString)} - {newValue.EndMonth.ToString(FormatString)}";
        }

        #region Template controls

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The old parts are unhooked before the new ones are fetched, so a re-applied template
            // leaves no bindings or handlers on the controls it replaced.
            UnregisterTemplateControls();
            _CalendarLeft = GetTemplateChild(PART_CalendarLeft) as MonthCalendar;
            _CalendarMiddle = GetTemplateChild(PART_CalendarMiddle) as MonthCalendar;
            _CalendarRight = GetTemplateChild(PART_CalendarRight) as MonthCalendar;
            _StartDateEditor = GetTemplateChild(PART_StartDateEditor) as DateTimeUpDown;
            _EndDateEditor = GetTemplateChild(PART_EndDateEditor) as DateTimeUpDown;
            RegisterTemplateControls();
        }

        /// <summary>
        /// Mirrors RegisterTemplateControls exactly. Each binding and handler added there is
        /// removed here.
        /// </summary>
        private void UnregisterTemplateControls()
        {
            if (_CalendarLeft != null)
            {
                BindingOperations.ClearBinding(_CalendarLeft, MonthCalendar.SelectedMonthRangeProperty);
                BindingOperations.ClearBinding(_CalendarLeft, MonthCalendar.MinimumProperty);
                BindingOperations.ClearBinding(_CalendarLeft, MonthCalendar.MaximumProperty);
                _CalendarLeft.DisplayYearUpdated -= OnCalendarDisplayYearUpdated;
            }

            if (_CalendarMiddle != null)
            {
                BindingOperations.ClearBinding(_CalendarMiddle, MonthCalendar.SelectedMonthRangeProperty);
                BindingOperations.ClearBinding(_CalendarMiddle, MonthCalendar.MinimumProperty);
                BindingOperations.ClearBinding(_CalendarMiddle, MonthCalendar.MaximumProperty);
                _CalendarMiddle.DisplayYearUpdated -= OnCalendarDisplayYearUpdated;
            }

            if (_CalendarRight != null)
            {
                BindingOperations.ClearBinding(_CalendarRight, MonthCalendar.SelectedMonthRangeProperty);
                BindingOperations.ClearBinding(_CalendarRight, MonthCalendar.MinimumProperty);
                BindingOperations.ClearBinding(_CalendarRight, MonthCalendar.MaximumProperty);
                _CalendarRight.DisplayYearUpdated -= OnCalendarDisplayYearUpdated;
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
        /// Each calendar gets Extended selection mode and one-way bindings to this control's
        /// selection and its Minimum and Maximum. The calendars therefore only display the
        /// selection, and changes reach this control through the mouse handlers and
        /// DisplayYearUpdated.
        /// </summary>
        private void RegisterTemplateControls()
        {
            if (_CalendarLeft != null)
            {
                _CalendarLeft.SelectionMode = SelectionMode.Extended;
                _CalendarLeft.SetBinding(MonthCalendar.SelectedMonthRangeProperty, new Binding(SelectedMonthRangeProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarLeft.SetBinding(MonthCalendar.MinimumProperty, new Binding(MinimumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarLeft.SetBinding(MonthCalendar.MaximumProperty, new Binding(MaximumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarLeft.DisplayYearUpdated += OnCalendarDisplayYearUpdated;
            }

            if (_CalendarMiddle != null)
            {
                _CalendarMiddle.SelectionMode = SelectionMode.Extended;
                _CalendarMiddle.SetBinding(MonthCalendar.SelectedMonthRangeProperty, new Binding(SelectedMonthRangeProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarMiddle.SetBinding(MonthCalendar.MinimumProperty, new Binding(MinimumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarMiddle.SetBinding(MonthCalendar.MaximumProperty, new Binding(MaximumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarMiddle.DisplayYearUpdated += OnCalendarDisplayYearUpdated;
            }

            if (_CalendarRight != null)
            {
                _CalendarRight.SelectionMode = SelectionMode.Extended;
                _CalendarRight.SetBinding(MonthCalendar.SelectedMonthRangeProperty, new Binding(SelectedMonthRangeProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarRight.SetBinding(MonthCalendar.MinimumProperty, new Binding(MinimumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarRight.SetBinding(MonthCalendar.MaximumProperty, new Binding(MaximumProperty.Name) { Source = this, Mode = BindingMode.OneWay });
                _CalendarRight.DisplayYearUpdated += OnCalendarDisplayYearUpdated;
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
        /// Converts the year of whichever calendar scrolled into the right-hand year. For example,
        /// if the left calendar moves to year Y, DisplayEndYear becomes Y+2 and
        /// UpdateCalendarDisplayYear sets the middle calendar to Y+1 and the right to Y+2.
        /// </summary>
        private void OnCalendarDisplayYearUpdated(object sender, EventArgs e)
        {
            if (sender == _CalendarLeft) DisplayEndYear = _CalendarLeft.DisplayYear + 2;
            if (sender == _CalendarMiddle) DisplayEndYear = _CalendarMiddle.DisplayYear + 1;
            if (sender == _CalendarRight) DisplayEndYear = _CalendarRight.DisplayYear;
        }

        private void OnDateEditorValueChanged(object sender, RoutedEventArgs e)
        {
            // The guard skips changes written by UpdateDateEditors. Because the flag is set here
            // first, the UpdateDateEditors call triggered by the new selection does nothing and
            // the typed values stay as entered.
            if (!_IsInternalUpdate && _StartDateEditor != null && _EndDateEditor != null)
            {
                _IsInternalUpdate = true;

                // A missing month or a start after the end clears the selection, which disables
                // Apply. The editors keep what was typed, and ValidateDates flags the invalid
                // side.
                if (_StartDateEditor.Value == null || _EndDateEditor.Value == null)
                    SelectedMonthRange = default;
                else if (_StartDateEditor.Value > _EndDateEditor.Value)
                    SelectedMonthRange = default;
                else
                    SelectedMonthRange = new MonthRange(_StartDateEditor.Value.Value, _EndDateEditor.Value.Value);

                // Validation is run here directly because UpdateDateEditors, which normally
                // validates, was skipped by the flag.
                ValidateDates();
                _IsInternalUpdate = false;
            }
        }

        private void OnDateEditorGotFocus(object sender, RoutedEventArgs e)
        {
            // Whichever editor gains focus decides where the next calendar click lands.
            IsStartDateFocused = sender == _StartDateEditor;
        }

        protected override void OnExecutedApply(ExecutedRoutedEventArgs e)
        {
            // Commits the pending selection before the base handling of Apply runs.
            Value = SelectedMonthRange;
            base.OnExecutedApply(e);
        }

        protected override void OnCanExecuteApply(CanExecuteRoutedEventArgs e)
        {
            // For example, after typing a start month later than the end month the selection is
            // empty, so Apply stays disabled.
            e.CanExecute = !SelectedMonthRange.IsEmpty;
        }

        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            var source = e.OriginalSource as DependencyObject;
            // The pressed element may be a part inside a month button, so its ancestors are
            // searched for the button itself.
            _MouseDownCalendarButton = source == null ? null : TreeHelper.FindParent<MonthCalendarButton>(source, false, null);

            if (_MouseDownCalendarButton != null)
            {
                // Subtree capture keeps moves and the release routed to this control even when the
                // pointer crosses into another calendar or leaves the popup. Marking the event
                // handled keeps the button from acting on the press itself.
                Mouse.Capture(this, CaptureMode.SubTree);
                e.Handled = true;
            }

            base.OnMouseDown(e);
        }

        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            // Moves only change the selection while a press that began on a month button is
            // recorded.
            if (_MouseDownCalendarButton != null)
            {
                var source = e.OriginalSource as DependencyObject;
                // Dragging between two month buttons selects the span from the pressed month to
                // the month under the pointer, and focus goes back to the start editor.
                // MonthRange.FromDates receives the buttons in press-then-current order, so
                // dragging backwards hands it the later month first.
                var button = source == null ? null : TreeHelper.FindParent<MonthCalendarButton>(source, false, null);

                // Moving over the pressed button itself, or over no button, leaves the selection
                // unchanged.
                if (button != null && button != _MouseDownCalendarButton)
                {
                    SelectedMonthRange = MonthRange.FromDates(_MouseDownCalendarButton.DisplayYear, _MouseDownCalendarButton.Month, button.DisplayYear, button.Month);
                    IsStartDateFocused = true;
                }

                e.Handled = true;
            }

            base.OnMouseMove(e);
        }

        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            // Button releases are handled only when the press began on a month button. Any other
            // release falls through to the clearing below.
            if (_MouseDownCalendarButton != null)
            {
                var source = e.OriginalSource as DependencyObject;
                var button = source == null ? null : TreeHelper.FindParent<MonthCalendarButton>(source, false, null);

                if (button != null)
                {
                    // A release over a different button ends a drag with the same range as the
                    // last move. A release over the pressed button counts as a click and goes
                    // through SetSingleDate.
                    if (button != _MouseDownCalendarButton)
                    {
                        SelectedMonthRange = MonthRange.FromDates(_MouseDownCalendarButton.DisplayYear, _MouseDownCalendarButton.Month, button.DisplayYear, button.Month);
                        IsStartDateFocused = true;
                    }
                    else
                        SetSingleDate(button.DisplayYear, button.Month);
                }

                e.Handled = true;
            }

            // This is cleared on every mouse-up, even one outside any button, so a later move with
            // no button pressed never extends a selection.
            _MouseDownCalendarButton = null;
            ReleaseMouseCapture();
            base.OnMouseUp(e);
        }

        #endregion

        private void UpdateCalendarDisplayYear()
        {
            // Lays the three calendars out as consecutive years ending at DisplayEndYear, the
            // inverse of OnCalendarDisplayYearUpdated.
            if (_CalendarRight != null)
                _CalendarRight.DisplayYear = DisplayEndYear;

            if (_CalendarMiddle != null)
                _CalendarMiddle.DisplayYear = DisplayEndYear - 1;

            if (_CalendarLeft != null)
                _CalendarLeft.DisplayYear = DisplayEndYear - 2;
        }

        private void UpdateDisplayYear()
        {
            // Puts the selection's end month in view in the right-hand calendar. With an empty
            // selection, the current year is used.
            DisplayEndYear = SelectedMonthRange.IsEmpty ? DateTime.Now.Year : SelectedMonthRange.EndMonth.Year;
        }

        private void UpdateDateEditors()
        {
            if (!_IsInternalUpdate)
            {
                // Setting the flag before writing the editors stops their ValueChanged handler
                // from rebuilding the selection from a half-updated pair, such as a new start
                // month with the old end month.
                _IsInternalUpdate = true;
                if (_StartDateEditor != null)
                    _StartDateEditor.Value = SelectedMonthRange.IsEmpty ? (DateTime?)null : SelectedMonthRange.StartMonth;

                if (_EndDateEditor != null)
                    _EndDateEditor.Value = SelectedMonthRange.IsEmpty ? (DateTime?)null : SelectedMonthRange.EndMonth;

                ValidateDates();
                _IsInternalUpdate = false;
            }
        }

        /// <summary>
        /// Clicks alternate between the start and end month. With the start editor focused, a click
        /// starts a new one-month range and moves focus to the end. With the end editor focused, it
        /// extends from the current start month to the clicked month, then returns focus to the
        /// start. If there is no start month yet, it falls back to a one-month range.
        /// </summary>
        private void SetSingleDate(int year, int month)
        {
            // In the start phase, the clicked month becomes a one-month range.
            if (IsStartDateFocused)
            {
                SelectedMonthRange = new MonthRange(year, month);
                IsStartDateFocused = false;
            }
            else if (_StartDateEditor != null && _StartDateEditor.Value != null)
            {
                // The clicked month is turned into the first day of that month. If it lies before
                // the start month, FromDates receives the later month first, the same as a
                // backwards drag.
                SelectedMonthRange = MonthRange.FromDates(_StartDateEditor.Value.Value, new DateTime(year, month, 1));
                IsStartDateFocused = true;
            }
            else
            {
                SelectedMonthRange = new MonthRange(year, month);
                IsStartDateFocused = true;
            }
        }

        private void ValidateDates()
        {
            // The start month is valid whenever it is present. The end month is valid when it is
            // present and not before a present start, and with no start it is judged alone. For
            // example, an empty start with a set end marks only the start as invalid.
            IsStartDateValid = _StartDateEditor.Value != null;

            IsEndDateValid = _EndDateEditor.Value != null
                && !(IsStartDateValid
                    && _StartDateEditor.Value.Value > _EndDateEditor.Value.Value);
        }
    }
}
