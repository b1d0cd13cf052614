/*
 * A WPF date-range picker whose popup shows three calendars for consecutive months, plus a start
 * editor and an end editor. Day clicks and drags, editor edits and the "end date to today" command
 * all end up in the pending pair _InputStartDate/_InputEndDate. UpdateCalendar mirrors that pair
 * as a selection on all three calendars, and ValidateDates turns it into the IsStartDateValid and
 * IsEndDateValid flags. Value changes only when the inherited Apply command runs, and it takes the
 * pending pair as the new DateRange. OnApplyTemplate must have found the parts before the popup
 * logic can drive them.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Input;

    using ixdeMex.Framework.Core.Data;

    /// <summary>
    /// Each part is looked up by name in OnApplyTemplate. A part that is missing stays null, and
    /// its event wiring is skipped.
    /// </summary>
    [ TemplatePart( Name = PART_CalendarLeft, Type = typeof(Calendar) ) ]
    [ TemplatePart( Name = PART_CalendarMiddle, Type = typeof(Calendar) ) ]
    [ TemplatePart( Name = PART_CalendarRight, Type = typeof(Calendar) ) ]
    [ TemplatePart( Name = PART_StartDateEditor, Type = typeof(DateTimeUpDown) ) ]
    [ TemplatePart( Name = PART_EndDateEditor, Type = typeof(DateTimeUpDown) ) ]
    public class DateRangePicker : DateRangePickerBase<DateRange>
    {
        public const string PART_CalendarLeft = "PART_CalendarLeft";
        public const string PART_CalendarMiddle = "PART_CalendarMiddle";
        public const string PART_CalendarRight = "PART_CalendarRight";
        public const string PART_StartDateEditor = "PART_StartDateEditor";
        public const string PART_EndDateEditor = "PART_EndDateEditor";

        /// <summary>
        /// Bound in the constructor. It writes DateTime.Now into the end editor and does not touch
        /// the pending inputs directly.
        /// </summary>
        public static readonly ICommand SetEndDateToToday = new RoutedCommand();

        private Calendar _CalendarLeft;
        private Calendar _CalendarMiddle;
        private Calendar _CalendarRight;
        private DateTimeUpDown _StartDateEditor;
        private DateTimeUpDown _EndDateEditor;

        /// <summary>
        /// True while UpdateCalendarFromMouse writes into the editors. OnDateEditorValueChanged
        /// then ignores the editor changes, so it does not re-read the inputs that the mouse path
        /// has just set.
        /// </summary>
        private bool _IsCalendarUpdating;
        private bool _IsEditorUpdating;

        /// <summary>
        /// The pending range shown in the popup. Value is built from it only in OnExecutedApply,
        /// and either end may be null until then.
        /// </summary>
        private DateTime? _InputStartDate;
        private DateTime? _InputEndDate;

        /// <summary>
        /// _MouseDownDate is the day under the press and serves as the drag anchor. _MouseStartDate
        /// and _MouseEndDate are the ordered ends of the drag. All three are null outside a press.
        /// </summary>
        private DateTime? _MouseDownDate;
        private DateTime? _MouseStartDate;
        private DateTime? _MouseEndDate;

        /// <summary>
        /// Chooses which end the next single day click fills, and the change callback keeps
        /// keyboard focus on the matching editor.
        /// </summary>
        private static readonly DependencyPropertyKey IsStartDateFocusedPropertyKey = DependencyProperty.RegisterReadOnly(
            "IsStartDateFocused",
            typeof(bool),
            typeof(DateRangePicker),
            new FrameworkPropertyMetadata(
                false,
                (d, e) => ((DateRangePicker)d).OnIsStartDateFocusedChanged((bool)e.OldValue, (bool)e.NewValue)
            )
        );
        public static readonly DependencyProperty IsStartDateFocusedProperty = IsStartDateFocusedPropertyKey.DependencyProperty;

        private static readonly DependencyPropertyKey IsStartDateValidPropertyKey = DependencyProperty.RegisterReadOnly(
            "IsStartDateValid",
            typeof(bool),
            typeof(DateRangePicker),
            new FrameworkPropertyMetadata(false)
        );
        public static readonly DependencyProperty IsStartDateValidProperty = IsStartDateValidPropertyKey.DependencyProperty;

        private static readonly DependencyPropertyKey IsEndDateValidPropertyKey = DependencyProperty.RegisterReadOnly(
            "IsEndDateValid",
            typeof(bool),
            typeof(DateRangePicker),
            new FrameworkPropertyMetadata(false)
        );
        public static readonly DependencyProperty IsEndDateValidProperty = IsEndDateValidPropertyKey.DependencyProperty;

        public static readonly DependencyProperty PopupPlacementProperty = DependencyProperty.Register(
            "PopupPlacement",
            typeof(DateRangePickerPopupPlacement),
            typeof(DateRangePicker),
            new FrameworkPropertyMetadata(DateRangePickerPopupPlacement.Right)
        );

        static DateRangePicker( )
        {
            DefaultStyleKeyProperty.OverrideMetadata( typeof( DateRangePicker ),
                new FrameworkPropertyMetadata( typeof( DateRangePicker ) ) );
        }

        public DateRangePicker( )
        {
            this.CommandBindings.Add( new CommandBinding( SetEndDateToToday, this.SetEndDateToToday_Executed ) );
        }

        public bool IsStartDateFocused
        {
            get => (bool)GetValue( IsStartDateFocusedProperty );
            protected set => SetValue( IsStartDateFocusedPropertyKey, value );
        }

        /// <summary>
        /// WPF calls this only when the value actually changes. Together with OnDateEditorGotFocus,
        /// which sets the property from whichever editor gains focus, it keeps the property and the
        /// focused editor in step.
        /// </summary>
        protected virtual void OnIsStartDateFocusedChanged( bool oldValue, bool newValue )
        {
            DateTimeUpDown targetEditor = newValue ? this._StartDateEditor : this._EndDateEditor;
            if ( !targetEditor.IsFocused )
            {
                targetEditor.Focus( );
            }
        }

        public bool IsStartDateValid
        {
            get => (bool)GetValue( IsStartDateValidProperty );
            protected set => SetValue( IsStartDateValidPropertyKey, value );
        }

        public bool IsEndDateValid
        {
            get => (bool)GetValue( IsEndDateValidProperty );
            protected set => SetValue( IsEndDateValidPropertyKey, value );
        }

        public DateRangePickerPopupPlacement PopupPlacement
        {
            get => (DateRangePickerPopupPlacement)GetValue( PopupPlacementProperty );
            set => SetValue( PopupPlacementProperty, value );
        }

        /// <summary>
        /// HasValue and Text follow Value. An empty range clears Text. Without FormatString each
        /// date uses the default DateTime formatting, giving "start - end".
        /// </summary>
        protected override void OnValueChanged( DateRange oldValue, DateRange newValue )
        {
            this.HasValue = !newValue.IsEmpty;

            if ( newValue.IsEmpty )
            {
                this.Text = null;
            }
            else
            {
                this.Text = String.IsNullOrEmpty( this.FormatString )
                    ? $"{newValue.StartDate} - {newValue.EndDate}"
                    : $"{newValue.StartDate.ToString( this.FormatString )} - {newValue.EndDate.ToString( this.FormatString )}";
            }
        }

        /// <summary>
        /// The handlers are detached from the previous parts before the new lookup. Without this, a
        /// re-applied template would leave handlers on the discarded elements or attach them twice.
        /// </summary>
        public override void OnApplyTemplate( )
        {
            base.OnApplyTemplate( );

            UnregisterTemplateControls( );

            this._CalendarLeft = GetTemplateChild( PART_CalendarLeft ) as Calendar;
            this._CalendarMiddle = GetTemplateChild( PART_CalendarMiddle ) as Calendar;
            this._CalendarRight = GetTemplateChild( PART_CalendarRight ) as Calendar;
            this._StartDateEditor = GetTemplateChild( PART_StartDateEditor ) as DateTimeUpDown;
            this._EndDateEditor = GetTemplateChild( PART_EndDateEditor ) as DateTimeUpDown;
            
            RegisterTemplateControls( );
        }

        private void UnregisterTemplateControls( )
        {
            if ( Popup != null )
            {
                Popup.CustomPopupPlacementCallback = null;
            }

            if ( this._CalendarLeft != null )
            {
                this._CalendarLeft.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                this._CalendarLeft.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if ( this._CalendarMiddle != null )
            {
                this._CalendarMiddle.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                this._CalendarMiddle.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if ( this._CalendarRight != null )
            {
                this._CalendarRight.SelectedDatesChanged -= OnCalendarSelectedDatesChanged;
                this._CalendarRight.DisplayDateChanged -= OnCalendarDisplayDateChanged;
            }

            if ( this._StartDateEditor != null )
            {
                this._StartDateEditor.ValueChanged -= OnDateEditorValueChanged;
                this._StartDateEditor.GotFocus -= OnDateEditorGotFocus;
            }

            if ( this._EndDateEditor != null )
            {
                this._EndDateEditor.ValueChanged -= OnDateEditorValueChanged;
                this._EndDateEditor.GotFocus -= OnDateEditorGotFocus;
            }
        }

        /// <summary>
        /// SingleRange lets each calendar hold the contiguous selection that UpdateCalendar adds.
        /// All three calendars share the same two handlers, and the handlers tell the calendars
        /// apart by sender.
        /// </summary>
        private void RegisterTemplateControls( )
        {
            if ( Popup != null )
            {
                Popup.CustomPopupPlacementCallback = CustomPopupPlacement;
            }

            if ( this._CalendarLeft != null )
            {
                this._CalendarLeft.SelectionMode = CalendarSelectionMode.SingleRange;
                this._CalendarLeft.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                this._CalendarLeft.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if ( this._CalendarMiddle != null )
            {
                this._CalendarMiddle.SelectionMode = CalendarSelectionMode.SingleRange;
                this._CalendarMiddle.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                this._CalendarMiddle.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if ( this._CalendarRight != null )
            {
                this._CalendarRight.SelectionMode = CalendarSelectionMode.SingleRange;
                this._CalendarRight.SelectedDatesChanged += OnCalendarSelectedDatesChanged;
                this._CalendarRight.DisplayDateChanged += OnCalendarDisplayDateChanged;
            }

            if ( this._StartDateEditor != null )
            {
                this._StartDateEditor.ValueChanged += OnDateEditorValueChanged;
                this._StartDateEditor.GotFocus += OnDateEditorGotFocus;
            }

            if ( this._EndDateEditor != null )
            {
                this._EndDateEditor.ValueChanged += OnDateEditorValueChanged;
                this._EndDateEditor.GotFocus += OnDateEditorGotFocus;
            }
        }

        /// <summary>
        /// The popup sits just below the target, because the vertical offset equals the target
        /// height. With Right, the right edges line up: a 600-wide popup under a 200-wide target
        /// gives x = -400. With Center it gives x = -200. Any other placement leaves x at 0, which
        /// lines up the left edges.
        /// </summary>
        protected CustomPopupPlacement[] CustomPopupPlacement( Size popupSize, Size targetSize, Point offset )
        {
            double horizontalOffset = 0.0;
            double verticalOffset = targetSize.Height;

            switch ( PopupPlacement )
            {
                case DateRangePickerPopupPlacement.Right:
                    horizontalOffset = -popupSize.Width + targetSize.Width;
                    break;

                case DateRangePickerPopupPlacement.Center:
                    horizontalOffset = ( -popupSize.Width + targetSize.Width ) / 2.0;
                    break;
            }

            return new[]
            {
                new CustomPopupPlacement( new Point( horizontalOffset, verticalOffset ), PopupPrimaryAxis.Horizontal)
            };
        }

        /// <summary>
        /// Reads both inputs without checking them, which relies on OnCanExecuteApply having
        /// allowed the command. Value is set before base runs.
        /// </summary>
        protected override void OnExecutedApply( ExecutedRoutedEventArgs e )
        {
            this.Value = new DateRange( this._InputStartDate.Value, this._InputEndDate.Value );

            base.OnExecutedApply( e );
        }

        protected override void OnCanExecuteApply( CanExecuteRoutedEventArgs e )
        {
            // Apply needs both ends to be set, with the end not before the start. OnExecutedApply
            // reads both values on that basis.
            e.CanExecute = this._InputStartDate.HasValue && this._InputEndDate.HasValue
                && DateTime.Compare( this._InputStartDate.Value, this._InputEndDate.Value ) <= 0;
        }

        protected void SetEndDateToToday_Executed( object sender, ExecutedRoutedEventArgs e )
        {
            if ( this._EndDateEditor != null )
            {
                this._EndDateEditor.Value = DateTime.Now;
            }
        }

        /// <summary>
        /// First the display range of every calendar is limited to GetMinimumDate..GetMaximumDate.
        /// Then the current Value is loaded into the calendars and editors, or everything is
        /// cleared. The popup always starts with the start end active, so the first click picks the
        /// start.
        /// </summary>
        protected override void ResetPopup( )
        {
            if ( this._CalendarLeft != null && this._CalendarMiddle != null && this._CalendarRight != null )
            {
                DateTime minimumDate = GetMinimumDate( );
                DateTime maximumDate = GetMaximumDate( );

                this._CalendarLeft.DisplayDateStart = minimumDate;
                this._CalendarLeft.DisplayDateEnd = maximumDate;
                this._CalendarMiddle.DisplayDateStart = minimumDate;
                this._CalendarMiddle.DisplayDateEnd = maximumDate;
                this._CalendarRight.DisplayDateStart = minimumDate;
                this._CalendarRight.DisplayDateEnd = maximumDate;
            }

            if ( this.Value.IsEmpty )
            {
                ClearCalendar( );
            }
            else
            {
                UpdateCalendar( this.Value.StartDate, this.Value.EndDate, true );
                UpdateEditors( this.Value.StartDate, this.Value.EndDate );
            }

            // The property callback fires only on a change. If the property was already true, the
            // explicit Focus call is what still moves focus to the start editor.
            this.IsStartDateFocused = true;
            this._StartDateEditor.Focus( );
        }

        /// <summary>
        /// Clears the selection and shows today's month in the right calendar.
        /// OnCalendarDisplayDateChanged then moves the left and middle calendars to the two months
        /// before it.
        /// </summary>
        protected void ClearCalendar( )
        {
            if ( this._CalendarLeft != null && this._CalendarMiddle != null && this._CalendarRight != null )
            {
                ClearSelectedDates( this._CalendarLeft, this._CalendarMiddle, this._CalendarRight );

                this._CalendarRight.DisplayDate = DateTime.Now;
            }

            if ( this._StartDateEditor != null )
            {
                this._StartDateEditor.Value = null;
            }

            if ( this._EndDateEditor != null )
            {
                this._EndDateEditor.Value = null;
            }
        }

        /// <summary>
        /// Replaces the selection on all three calendars. Both ends first pass through
        /// GetValidDate. One remaining end selects a single day, two select the range, and none
        /// leaves the calendars empty. With updateDisplayDate the right calendar scrolls to that
        /// day, or to the end date. The mouse path passes false, so the calendars do not scroll
        /// under the pointer.
        /// </summary>
        protected void UpdateCalendar( DateTime? startDate, DateTime? endDate, bool updateDisplayDate )
        {
            if ( this._CalendarLeft != null && this._CalendarMiddle != null && this._CalendarRight != null )
            {
                ClearSelectedDates( this._CalendarLeft, this._CalendarMiddle, this._CalendarRight );

                startDate = GetValidDate( startDate );
                endDate = GetValidDate( endDate );

                if ( startDate.HasValue || endDate.HasValue )
                {
                    // Exactly one end is set.
                    if ( startDate.HasValue ^ endDate.HasValue )
                    {
                        DateTime date = startDate.HasValue
                            ? startDate.Value
                            : endDate.Value;

                        this._CalendarLeft.SelectedDates.Add( date );
                        this._CalendarMiddle.SelectedDates.Add( date );
                        this._CalendarRight.SelectedDates.Add( date );

                        if ( updateDisplayDate )
                        {
                            this._CalendarRight.DisplayDate = date;
                        }
                    }
                    else
                    {
                        this._CalendarLeft.SelectedDates.AddRange( startDate.Value, endDate.Value );
                        this._CalendarMiddle.SelectedDates.AddRange( startDate.Value, endDate.Value );
                        this._CalendarRight.SelectedDates.AddRange( startDate.Value, endDate.Value );

                        if ( updateDisplayDate )
                        {
                            this._CalendarRight.DisplayDate = endDate.Value;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Null stays null. A value on or before now minus 50 years is treated as no date. Any
        /// other value is cut to its date part, so 14:30 on a day selects that whole day.
        /// </summary>
        private DateTime? GetValidDate( DateTime? targetDate )
        {
            return !targetDate.HasValue
                ? targetDate
                : targetDate.Value.CompareTo( DateTime.Now.AddYears( -50 ) ) <= 0
                    ? (DateTime?)null
                    : targetDate.Value.Date;
        }

        private void OnCalendarSelectedDatesChanged( object sender, SelectionChangedEventArgs e )
        {
        }

        /// <summary>
        /// Both editors are read, not just the sender, so the pending pair always matches what the
        /// editors show.
        /// </summary>
        private void OnDateEditorValueChanged( object sender, RoutedEventArgs e )
        {
            if ( this._IsCalendarUpdating == false )
            {
                this._IsEditorUpdating = true;

                this._InputStartDate = this._StartDateEditor.Value;
                this._InputEndDate = this._EndDateEditor.Value;

                UpdateCalendarFromInput( true );

                this._IsEditorUpdating = false;
            }
        }

        private void UpdateEditors( DateTime? startDate, DateTime? endDate )
        {
            this._StartDateEditor.Value = startDate;
            this._EndDateEditor.Value = endDate;
        }

        /// <summary>
        /// The selection is shown first and then the validity flags are recomputed, both from the
        /// same inputs.
        /// </summary>
        private void UpdateCalendarFromInput( bool updateDisplayDate )
        {
            UpdateCalendar( this._InputStartDate, this._InputEndDate, updateDisplayDate );

            ValidateDates( );
        }

        /// <summary>
        /// The start is valid whenever it is set. The end is valid when it is set and either no
        /// start exists or the end is not before the start. For example, start on the 10th and end
        /// on the 5th gives a valid start and an invalid end.
        /// </summary>
        protected void ValidateDates( )
        {
            this.IsStartDateValid = this._InputStartDate.HasValue;

            this.IsEndDateValid = this._InputEndDate.HasValue && ( !this.IsStartDateValid || DateTime.Compare( this._InputStartDate.Value, this._InputEndDate.Value ) <= 0 );
        }

        /// <summary>
        /// Turns the sender's month into the right calendar's month (left +2, middle +1), then sets
        /// all three to consecutive months. For example, scrolling the left calendar to March puts
        /// the middle on April and the right on May. The target is clamped so the left month is not
        /// before the minimum and the right is not after the maximum. The DisplayDate changes raise
        /// this event again from the other calendars, but each such call computes the same target,
        /// so the calendars settle.
        /// </summary>
        private void OnCalendarDisplayDateChanged( object sender, CalendarDateChangedEventArgs e )
        {
            DateTime date = default(DateTime);

            if ( sender == this._CalendarLeft )
            {
                date = this._CalendarLeft.DisplayDate.AddMonths( 2 );
            }

            if ( sender == this._CalendarMiddle )
            {
                date = this._CalendarMiddle.DisplayDate.AddMonths( 1 );
            }

            if ( sender == this._CalendarRight )
            {
                date = this._CalendarRight.DisplayDate;
            }

            if ( DateTime.Compare( date.AddMonths( -2 ), GetMinimumDate( ) ) < 0 )
            {
                date = GetMinimumDate( ).AddMonths( 2 );
            }

            if ( DateTime.Compare( date, GetMaximumDate( ) ) > 0 )
            {
                date = GetMaximumDate( );
            }

            this._CalendarLeft.DisplayDate = date.AddMonths( -2 );
            this._CalendarMiddle.DisplayDate = date.AddMonths( -1 );
            this._CalendarRight.DisplayDate = date;
        }

        /// <summary>
        /// Throws on a null array, and otherwise clears every given calendar.
        /// </summary>
        protected void ClearSelectedDates( params Calendar[] calendars )
        {
            if ( calendars == null )
            {
                throw new ArgumentNullException( nameof(calendars) );
            }

            foreach ( Calendar calendar in calendars )
            {
                calendar.SelectedDates.Clear( );
            }
        }

        /// <summary>
        /// The preview stage catches a day press before the Calendar handles it. Marking it handled
        /// keeps the Calendar's own selection logic out. Presses that are not on a day button, such
        /// as the month navigation, pass through untouched.
        /// </summary>
        protected override void OnPreviewMouseDown( MouseButtonEventArgs e )
        {
            base.OnPreviewMouseDown( e );

            this._MouseDownDate = GetDateFromSource( e.OriginalSource );
            this._MouseStartDate = this._MouseDownDate;
            this._MouseEndDate = this._MouseDownDate;

            if ( this._MouseStartDate.HasValue )
            {
                UpdateCalendarFromMouse( );

                e.Handled = true;
            }
        }

        /// <summary>
        /// While pressed, the ends are ordered around the anchor. With the press on the 10th,
        /// moving to the 7th gives 7–10 and moving to the 14th gives 10–14. Moves over non-day
        /// elements are swallowed without changing anything.
        /// </summary>
        protected override void OnPreviewMouseMove( MouseEventArgs e )
        {
            base.OnPreviewMouseMove( e );

            if ( this._MouseDownDate.HasValue )
            {
                DateTime? date = GetDateFromSource( e.OriginalSource );

                if ( date.HasValue )
                {
                    // The pointer is still on the anchor and no drag has happened, so there is
                    // nothing to redraw.
                    if ( date == this._MouseDownDate && this._MouseStartDate == date && this._MouseEndDate == date )
                    {
                        e.Handled = true;

                        return;
                    }

                    if ( date < this._MouseDownDate )
                    {
                        this._MouseStartDate = date;
                        this._MouseEndDate = this._MouseDownDate;
                    }
                    else
                    {
                        this._MouseStartDate = this._MouseDownDate;
                        this._MouseEndDate = date;
                    }

                    UpdateCalendarFromMouse( );
                }

                e.Handled = true;
            }
        }

        /// <summary>
        /// There are three cases. A drag sets the range from the mouse ends. A click while the
        /// start is active sets both ends to that day and then makes the end active. A click while
        /// the end is active makes the clicked day the end, or the new start if it lies before the
        /// current start. In that case the old start becomes the end: with start 10 and a click on
        /// 4 the range is 4–10. If no start exists, only the end is set.
        /// </summary>
        private void UpdateCalendarFromMouse( )
        {
            bool useEndDateForDisplayDate = false;

            if ( this._MouseStartDate != this._MouseEndDate )
            {
                this._InputStartDate = this._MouseStartDate;
                this._InputEndDate = this._MouseEndDate;

                useEndDateForDisplayDate = true;
            }
            else if ( this.IsStartDateFocused )
            {
                this._InputStartDate = this._MouseDownDate;
                this._InputEndDate = this._MouseDownDate;
            }
            else
            {
                if ( this._MouseStartDate < this._InputStartDate )
                {
                    this._InputEndDate = this._InputStartDate;
                    this._InputStartDate = this._MouseDownDate;
                }
                else
                {
                    this._InputEndDate = this._MouseDownDate;
                }

                useEndDateForDisplayDate = true;
            }

            // The guard is held while the editors are written, so their change handlers leave the
            // inputs alone.
            this._IsCalendarUpdating = true;

            UpdateEditors( this._InputStartDate, this._InputEndDate );
            UpdateCalendarFromInput( false );

            this._IsCalendarUpdating = false;

            // After a drag or an end click the start becomes active again. After a start click the
            // end becomes active.
            this.IsStartDateFocused = useEndDateForDisplayDate;
        }

        /// <summary>
        /// Ends the press. Requerying commands makes Apply re-evaluate CanExecute against the new
        /// inputs.
        /// </summary>
        protected override void OnPreviewMouseUp( MouseButtonEventArgs e )
        {
            base.OnPreviewMouseUp( e );

            if ( this._MouseDownDate.HasValue )
            {
                this._MouseDownDate = null;
                this._MouseStartDate = null;
                this._MouseEndDate = null;

                CommandManager.InvalidateRequerySuggested( );

                e.Handled = true;
            }
        }

        /// <summary>
        /// Walks up from the hit element to the enclosing CalendarDayButton, whose DataContext
        /// holds its day. Returns null when the pointer is not over a day button, or when the
        /// DataContext is not a DateTime.
        /// </summary>
        private DateTime? GetDateFromSource( object source )
        {
            if ( source is DependencyObject )
            {
                CalendarDayButton day = TreeHelper.FindParent<CalendarDayButton>( (DependencyObject)source, true, null );

                if ( day != null && day.DataContext is DateTime )
                {
                    return (DateTime)day.DataContext;
                }
            }

            return null;
        }

        private void OnDateEditorGotFocus( object sender, RoutedEventArgs e )
        {
            this.IsStartDateFocused = sender == this._StartDateEditor;
        }
    }
}
