/*
 * A month picker control that shows the twelve months of one year and lets the user step that year
 * with routed commands. In single mode, clicking a month button selects that month in the
 * displayed year. In multiple mode, pressing a month button starts a drag with mouse capture; each
 * move over another month widens the range, and release ends the drag. Year stepping is limited by
 * the Minimum and Maximum dates, with the current date used when either is null. Each step raises
 * DisplayYearUpdated.
 */
using ixdeMex.Framework.Core.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using static Microsoft.VisualBasic.CompilerServices.Conversions;

namespace ixdeMex.Framework.WPF.Controls
{
    public class MonthCalendar : Control
    {
        /// <summary>
        /// These commands are bound to the year-step handlers for every MonthCalendar in the static
        /// constructor, so template buttons only need to reference them.
        /// </summary>
        public static readonly RoutedCommand PreviousYearCommand = new RoutedCommand("PreviousYear", typeof(DateRangePickerBase));
        public static readonly RoutedCommand NextYearCommand = new RoutedCommand("NextYear", typeof(DateRangePickerBase));

        public static readonly DependencyProperty DisplayInactiveDatesProperty = DependencyProperty.Register("DisplayInactiveDates", typeof(bool), typeof(MonthCalendar), new FrameworkPropertyMetadata(true));
        public bool DisplayInactiveDates
        {
            // The boxed property value is converted with ToBoolean rather than a direct cast.
            get { return ToBoolean(GetValue(DisplayInactiveDatesProperty)); }
            set { SetValue(DisplayInactiveDatesProperty, value); }
        }
        #region Year display
        public static readonly DependencyProperty NavButtonsDisplayProperty = DependencyProperty.Register("NavButtonsDisplay", typeof(CalendarNavButtonsDisplay), typeof(MonthCalendar), new FrameworkPropertyMetadata(CalendarNavButtonsDisplay.BackForward));
        public CalendarNavButtonsDisplay NavButtonsDisplay
        {
            get { return (CalendarNavButtonsDisplay)GetValue(NavButtonsDisplayProperty); }
            set { SetValue(NavButtonsDisplayProperty, value); }
        }

        /// <summary>
        /// The default year is read once, when the property is registered, so every instance starts
        /// at the year current when the type was first used. Two-way binding by default lets year
        /// stepping write back to a bound source.
        /// </summary>
        public static readonly DependencyProperty DisplayYearProperty = DependencyProperty.Register("DisplayYear", typeof(int), typeof(MonthCalendar), new FrameworkPropertyMetadata(DateTime.Now.Year, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public int DisplayYear
        {
            get { return (int)GetValue(DisplayYearProperty); }
            set { SetValue(DisplayYearProperty, value); }
        }
        public delegate void DisplayYearUpdatedEventHandler(object sender, EventArgs e);
        /// <summary>
        /// Backing field for DisplayYearUpdated; it holds the combined delegate, or null when
        /// nothing is subscribed.
        /// </summary>
        private DisplayYearUpdatedEventHandler DisplayYearUpdatedEvent;
        public event DisplayYearUpdatedEventHandler DisplayYearUpdated
        {
            // Lock-free add: combine the handler with the list just read, then swap it in only if
            // the field still holds that list. If another thread changed the field in between, the
            // loop retries with the newer list, so no subscription is lost.
            add
            {
                DisplayYearUpdatedEventHandler d_delegate;
                DisplayYearUpdatedEventHandler past_delegate = DisplayYearUpdatedEvent;
                do
                {
                    d_delegate = past_delegate;
                    DisplayYearUpdatedEventHandler combined_delegate = (DisplayYearUpdatedEventHandler)Delegate.Combine(d_delegate, value);
                    past_delegate = Interlocked.CompareExchange(ref DisplayYearUpdatedEvent, combined_delegate, d_delegate);
                }
                while ((object)past_delegate != d_delegate);
            }
            // Same compare-and-swap loop as add, using Delegate.Remove; removing a handler that
            // was never added leaves the list as it was.
            remove
            {
                DisplayYearUpdatedEventHandler d_delegate;
                DisplayYearUpdatedEventHandler past_delegate = DisplayYearUpdatedEvent;
                do
                {
                    d_delegate = past_delegate;
                    DisplayYearUpdatedEventHandler removed_delegate = (DisplayYearUpdatedEventHandler)Delegate.Remove(d_delegate, value);
                    past_delegate = Interlocked.CompareExchange(ref DisplayYearUpdatedEvent, removed_delegate, d_delegate);
                }
                while ((object)past_delegate != d_delegate);
            }
        }
        #endregion

        #region SelectedMonthRange
        /// <summary>
        /// Two-way by default, so selections made by clicks and drags flow back to a bound source.
        /// Every change is routed to OnSelectedMonthRangeUpdated.
        /// </summary>
        public static readonly DependencyProperty SelectedMonthRangeProperty = DependencyProperty.Register("SelectedMonthRange", typeof(MonthRange), typeof(MonthCalendar), new FrameworkPropertyMetadata(default(MonthRange), FrameworkPropertyMetadataOptions.BindsTwoWayByDefault) { PropertyChangedCallback = (d, e) => ((MonthCalendar)d).OnSelectedMonthRangeUpdated((MonthRange)e.OldValue, (MonthRange)e.NewValue) });

        public MonthRange SelectedMonthRange
        {
            get { return (MonthRange)GetValue(SelectedMonthRangeProperty); }
            set { SetValue(SelectedMonthRangeProperty, value); }
        }
        private void OnSelectedMonthRangeUpdated(MonthRange oldValue, MonthRange newValue)
        {

        }
        #endregion
        #region Minimum/Maximum properties

        /// <summary>
        /// Defaults to DateTime.MinValue, so year 1 is the lower limit. Null is allowed and makes
        /// GetMinimumDate use the current date instead.
        /// </summary>
        public static readonly DependencyProperty MinimumProperty = DependencyProperty.Register("Minimum", typeof(DateTime?), typeof(MonthCalendar), new UIPropertyMetadata(DateTime.MinValue));

        public DateTime? Minimum
        {
            get { return (DateTime?)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        /// <summary>
        /// Defaults to DateTime.MaxValue, so year 9999 is the upper limit; null makes
        /// GetMaximumDate use the current date.
        /// </summary>
        public static readonly DependencyProperty MaximumProperty = DependencyProperty.Register("Maximum", typeof(DateTime?), typeof(MonthCalendar), new UIPropertyMetadata(DateTime.MaxValue));

        public DateTime? Maximum
        {
            get { return (DateTime?)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        #endregion
        #region Selection Mode properties
        public static readonly DependencyProperty SelectionModeProperty = DependencyProperty.Register("SelectionMode", typeof(SelectionMode), typeof(MonthCalendar), new FrameworkPropertyMetadata(SelectionMode.Single));

        public SelectionMode SelectionMode
        {
            get { return (SelectionMode)GetValue(SelectionModeProperty); }
            set { SetValue(SelectionModeProperty, value); }
        }
        #endregion
        #region Calendar Selection
        /// <summary>
        /// Receives Click from any button inside the control, but only a MonthCalendarButton source
        /// in Single mode changes the selection, to that one month of the displayed year.
        /// </summary>
        private void OnCalendarButtonClick(RoutedEventArgs e)
        {
            if (SelectionMode == SelectionMode.Single)
            {
                MonthCalendarButton button = e.OriginalSource as MonthCalendarButton;
                if (button != null)
                    SelectedMonthRange = new MonthRange(DisplayYear, button.Month);
            }
        }
        #endregion
        #region Multiple Selection
        /// <summary>
        /// True from a press on a month button in Multiple mode until the release; it gates move
        /// and release handling.
        /// </summary>
        private bool _IsDragOperation;

        /// <summary>
        /// In Multiple mode a press on a month button starts the drag. The range is reset to just
        /// that month, and the subtree capture makes later moves over other buttons, and the
        /// release, reach this control even outside it.
        /// </summary>
        protected override void OnPreviewMouseDown(System.Windows.Input.MouseButtonEventArgs e)
        {
            if (SelectionMode == SelectionMode.Multiple)
            {
                DependencyObject source = e.OriginalSource as DependencyObject;
                MonthCalendarButton button = source == null ? null : TreeHelper.FindParent<MonthCalendarButton>(source);
                if (button != null)
                {
                    _IsDragOperation = true;
                    Mouse.Capture(this, CaptureMode.SubTree);
                    SelectedMonthRange = new MonthRange(DisplayYear, button.Month);
                    e.Handled = true;
                }
            }
            base.OnMouseDown(e);
        }

        /// <summary>
        /// While dragging, each move over a month button passes the current range and that button's
        /// month to MonthRange.Combine. Moves over anything else leave the range unchanged but are
        /// still marked handled.
        /// </summary>
        protected override void OnPreviewMouseMove(System.Windows.Input.MouseEventArgs e)
        {
            if (_IsDragOperation)
            {
                MonthCalendarButton button = TreeHelper.FindParent<MonthCalendarButton>(e.OriginalSource as DependencyObject);
                if (button != null)
                {
                    SelectedMonthRange = SelectedMonthRange.Combine(DisplayYear, button.Month);
                }
                e.Handled = true;
            }
            base.OnMouseMove(e);
        }
        protected override void OnPreviewMouseUp(System.Windows.Input.MouseButtonEventArgs e)
        {
            // Releasing the button ends the drag; the capture taken on press delivers the release
            // even outside this control.
            if (_IsDragOperation)
            {
                _IsDragOperation = false;
                ReleaseMouseCapture();
                e.Handled = true;
            }
            base.OnMouseUp(e);
        }
        #endregion

        /// <summary>
        /// Class-level registration gives every instance its default style, the year command
        /// bindings and the month click handler without any per-instance setup.
        /// </summary>
        static MonthCalendar()
        {
            // Set the key to reference the style for this control
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(MonthCalendar), new FrameworkPropertyMetadata(typeof(MonthCalendar)));

            CommandManager.RegisterClassCommandBinding(typeof(MonthCalendar), new CommandBinding(PreviousYearCommand, (s, e) => ((MonthCalendar)s).OnExecutedPreviousYear(e), (s, e) => ((MonthCalendar)s).OnCanExecutePreviousYear(e)));
            CommandManager.RegisterClassCommandBinding(typeof(MonthCalendar), new CommandBinding(NextYearCommand, (s, e) => ((MonthCalendar)s).OnExecutedNextYear(e), (s, e) => ((MonthCalendar)s).OnCanExecuteNextYear(e)));
            EventManager.RegisterClassHandler(typeof(MonthCalendar), System.Windows.Controls.Primitives.ButtonBase.ClickEvent, (RoutedEventHandler)((d, e) => ((MonthCalendar)d).OnCalendarButtonClick(e)));
        }

        public MonthCalendar() : base()
        {
        }

        /// <summary>
        /// The step back is allowed only while the minimum's year is below the displayed year. With
        /// the default minimum in year 1, DisplayYear 3 passes (1 &lt; 3) but DisplayYear 1 does
        /// not (1 &lt; 1 is false).
        /// </summary>
        protected virtual void OnCanExecutePreviousYear(CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = GetMinimumDate().Year < DisplayYear && DisplayYear > 0;
        }
        protected virtual void OnExecutedPreviousYear(ExecutedRoutedEventArgs e)
        {
            DisplayYear -= 1;
            RaiseDisplayYearUpdated();
        }
        /// <summary>
        /// With the default maximum in year 9999, NextYear stays enabled until DisplayYear reaches
        /// 9999.
        /// </summary>
        protected virtual void OnCanExecuteNextYear(CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = GetMaximumDate().Year > DisplayYear;
        }
        protected virtual void OnExecutedNextYear(ExecutedRoutedEventArgs e)
        {
            DisplayYear += 1;
            RaiseDisplayYearUpdated();
        }
        /// <summary>
        /// A null Minimum falls back to the current date, which blocks stepping back to or past the
        /// current year.
        /// </summary>
        protected DateTime GetMinimumDate()
        {
            if (!Minimum.HasValue)
            {
                return DateTime.Now;
            }

            return Minimum.Value;
        }
        protected DateTime GetMaximumDate()
        {
            if (!Maximum.HasValue)
            {
                return DateTime.Now;
            }

            return Maximum.Value;
        }
        private void RaiseDisplayYearUpdated()
        {
            // The field is copied to a local first, so a handler removed on another thread cannot
            // turn it null between the check and the call.
            var handler = DisplayYearUpdatedEvent;
            if ((object)handler != null)
                handler(this, EventArgs.Empty);
        }
    }

}
