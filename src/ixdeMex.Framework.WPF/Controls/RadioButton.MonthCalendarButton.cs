/*
 * Defines one month cell of a MonthCalendar that works out its label, its enabled state and its
 * selection styling from a year, a month, a selected range and optional limits. When it is placed
 * under a MonthCalendar, OnVisualParentChanged binds DisplayYear, SelectedMonthRange, Minimum and
 * Maximum to that calendar, while Month is set from outside. Each change callback re-runs
 * whichever of UpdateEnabled, UpdateFormattedMonth and UpdateSelctionAndHighlight depends on that
 * input. This keeps IsEnabled, FormattedMonth and the four selection flags in step with the
 * inputs. FormattedMonth, IsSelectionStart and IsSelectionEnd have private setters, so only these
 * update methods write them.
 */
using ixdeMex.Framework.Core.Data;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Defines a selectable item in a MonthCalendar.
    /// </summary>
    public class MonthCalendarButton : Button
    {
        static MonthCalendarButton()
        {
            // Points the default style key at this type, so WPF looks up a theme style for
            // MonthCalendarButton instead of using the plain Button style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(MonthCalendarButton), new FrameworkPropertyMetadata(typeof(MonthCalendarButton)));
        }

        public MonthCalendarButton()
        {
        }

        /// <summary>
        /// IsSelected 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty IsSelectedProperty
            = DependencyProperty.Register(
                nameof(IsSelected),
                typeof(bool),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(bool),
                    (d, e) => ((MonthCalendarButton)d).OnIsSelectedUpdated((bool)e.OldValue, (bool)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton이 선택되었는지 여부를 가져오거나 설정합니다.
        /// </summary>
        public bool IsSelected
        {
            get { return (bool)GetValue(IsSelectedProperty); }
            set { SetValue(IsSelectedProperty, value); }
        }
        private void OnIsSelectedUpdated(bool oldValue, bool newValue)
        {
        }



        /// <summary>
        /// Registered read-only: only code holding this key, namely the private setter below, can
        /// change the value, while the public IsSelectionStartProperty serves bindings and
        /// triggers.
        /// </summary>
        private static readonly DependencyPropertyKey IsSelectionStartPropertyKey =
            DependencyProperty.RegisterReadOnly(nameof(IsSelectionStart),
                typeof(bool),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(bool)));
        /// <summary>
        /// IsSelectionStart 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty IsSelectionStartProperty = IsSelectionStartPropertyKey.DependencyProperty;
        /// <summary>
        /// 현재 MonthCalendarButton이 시간 범위의 시작인지 여부를 가져옵니다.
        /// </summary>
        public bool IsSelectionStart
        {
            get { return (bool)GetValue(IsSelectionStartProperty); }
            private set { SetValue(IsSelectionStartPropertyKey, value); }
        }

        private static readonly DependencyPropertyKey IsSelectionEndPropertyKey =
            DependencyProperty.RegisterReadOnly(nameof(IsSelectionEnd),
                typeof(bool),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(bool)));
        /// <summary>
        /// IsSelectionEnd 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty IsSelectionEndProperty = IsSelectionEndPropertyKey.DependencyProperty;
        /// <summary>
        /// 현재 MonthCalendarButton이 시간 범위의 끝인지 여부를 가져옵니다.
        /// </summary>
        public bool IsSelectionEnd
        {
            get { return (bool)GetValue(IsSelectionEndProperty); }
            private set { SetValue(IsSelectionEndPropertyKey, value); }
        }

        /// <summary>
        /// IsHighlighted 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty IsHighlightedProperty
            = DependencyProperty.Register(
                nameof(IsHighlighted),
                typeof(bool),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(bool),
                    (d, e) => ((MonthCalendarButton)d).OnIsHighlightedUpdated((bool)e.OldValue, (bool)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton이 시간 범위 내에 포함되는지 여부를 가져옵니다.
        /// </summary>
        public bool IsHighlighted
        {
            get { return (bool)GetValue(IsHighlightedProperty); }
            set { SetValue(IsHighlightedProperty, value); }
        }
        private void OnIsHighlightedUpdated(bool oldValue, bool newValue)
        {
        }

        /// <summary>
        /// Month 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty MonthProperty
            = DependencyProperty.Register(
                nameof(Month),
                typeof(int),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(int),
                    (d, e) => ((MonthCalendarButton)d).OnMonthUpdated((int)e.OldValue, (int)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 월을 가져오거나 설정합니다.
        /// </summary>
        public int Month
        {
            get { return (int)GetValue(MonthProperty); }
            set { SetValue(MonthProperty, value); }
        }
        /// <summary>
        /// Month feeds all three derived states: whether it lies within the limits, its label, and
        /// where it sits in the selected range.
        /// </summary>
        private void OnMonthUpdated(int oldValue, int newValue)
        {
            UpdateEnabled();
            UpdateFormattedMonth();
            UpdateSelctionAndHighlight();
        }

        /// <summary>
        /// Formatter 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty FormatterProperty
            = DependencyProperty.Register(
                nameof(Formatter),
                typeof(string),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata("MMM",
                    (d, e) => ((MonthCalendarButton)d).OnFormatterUpdated((string)e.OldValue, (string)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 월 문자열을 포맷하기 위한 포맷터를 가져오거나 설정합니다.
        /// </summary>
        public string Formatter
        {
            get { return (string)GetValue(FormatterProperty); }
            set { SetValue(FormatterProperty, value); }
        }
        /// <summary>
        /// The format string only affects the label, so nothing else is recomputed.
        /// </summary>
        private void OnFormatterUpdated(string oldValue, string newValue)
        {
            UpdateFormattedMonth();
        }

        private static readonly DependencyPropertyKey FormattedMonthPropertyKey =
            DependencyProperty.RegisterReadOnly(nameof(FormattedMonth),
                typeof(string),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(string)));
        /// <summary>
        /// FormattedMonth 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty FormattedMonthProperty = FormattedMonthPropertyKey.DependencyProperty;
        /// <summary>
        /// 포맷이 적용 된 현재 MonthCalendarButton의 월을 표현하는 문자열을 가져옵니다.
        /// </summary>
        public string FormattedMonth
        {
            get { return (string)GetValue(FormattedMonthProperty); }
            private set { SetValue(FormattedMonthPropertyKey, value); }
        }

        /// <summary>
        /// DisplayYear 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty DisplayYearProperty
            = DependencyProperty.Register(
                nameof(DisplayYear),
                typeof(int),
                typeof(MonthCalendarButton),
                new FrameworkPropertyMetadata(default(int),
                    (d, e) => ((MonthCalendarButton)d).OnDisplayYearUpdated((int)e.OldValue, (int)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 연도를 가져오거나 설정합니다.
        /// </summary>
        public int DisplayYear
        {
            get { return (int)GetValue(DisplayYearProperty); }
            set { SetValue(DisplayYearProperty, value); }
        }
        /// <summary>
        /// The year matters for the limits and the range, but not for the label, because
        /// UpdateFormattedMonth never reads DisplayYear.
        /// </summary>
        private void OnDisplayYearUpdated(int oldValue, int newValue)
        {
            UpdateEnabled();
            UpdateSelctionAndHighlight();
        }

        /// <summary>
        /// SelectedMonthRange 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty SelectedMonthRangeProperty
            = DependencyProperty.Register(
                nameof(SelectedMonthRange), 
                typeof(MonthRange),
                typeof(MonthCalendarButton), 
                new FrameworkPropertyMetadata(default(MonthRange),
                    (d, e) => ((MonthCalendarButton)d).OnSelectedMonthRangeUpdated((MonthRange)e.OldValue, (MonthRange)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 월 범위를 가져오거나 설정합니다.
        /// </summary>
        public MonthRange SelectedMonthRange
        {
            get { return (MonthRange)GetValue(SelectedMonthRangeProperty); }
            set { SetValue(SelectedMonthRangeProperty, value); }
        }
        /// <summary>
        /// A new range only changes the selection flags; the enabled state and the label do not
        /// depend on it.
        /// </summary>
        private void OnSelectedMonthRangeUpdated(MonthRange oldValue, MonthRange newValue)
        {
            UpdateSelctionAndHighlight();
        }

        /// <summary>
        /// Minimum 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty MinimumProperty = 
            DependencyProperty.Register(
                nameof(Minimum), 
                typeof(DateTime?), 
                typeof(MonthCalendarButton), 
                new FrameworkPropertyMetadata(null,
                    (d, e) => ((MonthCalendarButton)d).OnMinimumUpdated((DateTime?)e.OldValue, (DateTime?)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 최소 날짜를 가져오거나 설정합니다.
        /// </summary>
        public DateTime? Minimum
        {
            get { return (DateTime?)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }
        /// <summary>
        /// The limits only decide IsEnabled.
        /// </summary>
        private void OnMinimumUpdated(DateTime? oldValue, DateTime? newValue)
        {
            UpdateEnabled();
        }

        /// <summary>
        /// Maximum 종속속성입니다.
        /// </summary>
        public static readonly DependencyProperty MaximumProperty = 
            DependencyProperty.Register(
                nameof(Maximum), 
                typeof(DateTime?), 
                typeof(MonthCalendarButton), 
                new FrameworkPropertyMetadata(null,
                    (d, e) => ((MonthCalendarButton)d).OnMaximumUpdated((DateTime?)e.OldValue, (DateTime?)e.NewValue)));
        /// <summary>
        /// 현재 MonthCalendarButton의 최대 날짜를 가져오거나 설정합니다.
        /// </summary>
        public DateTime? Maximum
        {
            get { return (DateTime?)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }
        private void OnMaximumUpdated(DateTime? oldValue, DateTime? newValue)
        {
            UpdateEnabled();
        }

        /// <summary>
        /// Compares the year first and then the month, so the check works at month level. Example:
        /// a Minimum of 2024-03-15 with DisplayYear 2024 disables months 1 and 2 and leaves March
        /// enabled, because the day is dropped. With the default DisplayYear of 0, any Minimum year
        /// from 1 upward disables the button until a real year arrives.
        /// </summary>
        private void UpdateEnabled()
        {
            // A missing Minimum falls back to the current month, and so does a missing Maximum
            // below, so with neither limit set only the current month is enabled.
            var minDate = GetValueOrNow(Minimum);
            if (DisplayYear < minDate.Year || DisplayYear == minDate.Year && Month < minDate.Month)
            {
                IsEnabled = false;
                return;
            }
            var maxDate = GetValueOrNow(Maximum);
            if (DisplayYear > maxDate.Year || DisplayYear == maxDate.Year && Month > maxDate.Month)
            {
                IsEnabled = false;
                return;
            }
            IsEnabled = true;
        }
        /// <summary>
        /// Returns the first day of the given month, or of the current local month when the
        /// argument is null, which strips the day and time so that only year and month are
        /// compared.
        /// </summary>
        private DateTime GetValueOrNow(DateTime? target)
        {
            var now = target ?? DateTime.Now;
            return new DateTime(now.Year, now.Month, 1);
        }

        private void UpdateFormattedMonth()
        {
            // A null or empty Formatter, or a Month outside 1 to 12, shows the bare number, e.g.
            // Month 3 gives "3".
            if (string.IsNullOrEmpty(Formatter) || Month < 1 || Month > 12)
            {
                FormattedMonth = $"{Month}";
                return;
            }
            // The current year only serves to build a valid DateTime; day 1 exists in every month,
            // so any Month from 1 to 12 gives a valid date.
            var now = DateTime.Now;
            var date = new DateTime(now.Year, Month, 1);
            // Formats with the current culture, so the default "MMM" pattern yields that culture's
            // abbreviated month name.
            FormattedMonth = date.ToString(Formatter);
        }

        /// <summary>
        /// Turns the button's place in the range into one of four states: a range that starts and
        /// ends on this month, an edge of the range, a month inside the range, or a month outside
        /// it. Each state sets all four flags, so no flag from an earlier range is left behind.
        /// </summary>
        private void UpdateSelctionAndHighlight()
        {
            var isStart = SelectedMonthRange.StartsOn(DisplayYear, Month);
            var isEnd = SelectedMonthRange.EndsOn(DisplayYear, Month);

            // Start and end on the same month means a one-month selection, which is shown as
            // selected with no edge flags and no highlight.
            if (isStart && isEnd)
            {
                IsSelected = true;
                IsSelectionStart = false;
                IsSelectionEnd = false;
                IsHighlighted = false;
                return;
            }
            // Exactly one edge matches here, so the button is selected and highlighted and carries
            // only the flag for that edge.
            if (isStart || isEnd)
            {
                IsSelected = true;
                IsSelectionStart = isStart;
                IsSelectionEnd = isEnd;
                IsHighlighted = true;
                return;
            }
            // Contains is consulted only after the edge cases, so what it returns for the edges
            // themselves makes no difference.
            if (SelectedMonthRange.Contains(DisplayYear, Month))
            {
                IsSelected = false;
                IsSelectionStart = false;
                IsSelectionEnd = false;
                IsHighlighted = true;
                return;
            }

            // Outside the range, or when no case matched, every flag is cleared.
            IsSelected = false;
            IsSelectionStart = false;
            IsSelectionEnd = false;
            IsHighlighted = false;
        }

        /// <summary>
        /// Runs each time the button gets a new visual parent; if FindParent yields a
        /// MonthCalendar, the four shared inputs are bound to it so that all buttons in one
        /// calendar follow the same year, range and limits.
        /// </summary>
        protected override void OnVisualParentChanged(DependencyObject oldParent)
        {
            base.OnVisualParentChanged(oldParent);

            var parentCalendar = TreeHelper.FindParent<MonthCalendar>(this);
            if (parentCalendar != null)
            {
                // Bindings are built from each property's registered name with the calendar as
                // Source. SetBinding replaces any earlier binding on the same property, so a move
                // to another calendar rebinds the button, while finding no calendar leaves the
                // existing bindings in place.
                this.SetBinding(DisplayYearProperty, new Binding(MonthCalendar.DisplayYearProperty.Name) { Source = parentCalendar });
                this.SetBinding(SelectedMonthRangeProperty, new Binding(MonthCalendar.SelectedMonthRangeProperty.Name) { Source = parentCalendar });
                this.SetBinding(MinimumProperty, new Binding(MonthCalendar.MinimumProperty.Name) { Source = parentCalendar });
                this.SetBinding(MaximumProperty, new Binding(MonthCalendar.MaximumProperty.Name) { Source = parentCalendar });
            }
        }
    }
}
