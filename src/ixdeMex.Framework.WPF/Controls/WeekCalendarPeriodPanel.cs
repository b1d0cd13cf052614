/*
 * Lays out and draws the periods of a WeekCalendar owner as a time grid. Each period is placed in
 * its day's column at a vertical offset set by its begin time, and OnRender draws time lines and
 * day separators from the owner's brushes. The owner is found through ItemsControl.GetItemsOwner
 * and cached, and while this panel is the items host it registers itself as the owner's
 * InternalItemsHost. Mouse handling shares _MouseDownPoint and _NewPeriod: a click on the
 * background adds a period, and a drag adds one and stretches it. Times snap to
 * MinEditIntervalMinutes and are clamped to TimeBegin..TimeEnd.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendarPeriodPanel : Panel
	{

		public WeekCalendarPeriodPanel() : base()
		{
		}

		static WeekCalendarPeriodPanel()
		{
			IsDraggingProperty = DependencyProperty.Register("IsDragging", typeof(bool), typeof(WeekCalendarPeriodPanel), new FrameworkPropertyMetadata(false));
			DefaultStyleKeyProperty.OverrideMetadata(typeof(WeekCalendarPeriodPanel), new FrameworkPropertyMetadata(typeof(WeekCalendarPeriodPanel)));
		}

		public bool IsDragging
		{
			get
			{
				return Conversions.ToBoolean(GetValue(IsDraggingProperty));
			}
			set
			{
				SetValue(IsDraggingProperty, value);
			}
		}

		public static readonly DependencyProperty IsDraggingProperty;
		private WeekCalendar _Owner;

		protected WeekCalendar Owner
		{
			get
			{
				if (_Owner == null)
				{
					// The lookup repeats on each access until a WeekCalendar owner is found; an
					// owner of any other type gives null.
					_Owner = ItemsControl.GetItemsOwner(this) as WeekCalendar;
				}

				return _Owner;
			}
		}

		protected override void OnIsItemsHostChanged(bool oldIsItemsHost, bool newIsItemsHost)
		{
			base.OnIsItemsHostChanged(oldIsItemsHost, newIsItemsHost);
			if (newIsItemsHost)
			{
				var _Owner1 = Owner;
				if (_Owner1 != null)
				{
					{
						IItemContainerGenerator withBlock = _Owner1.ItemContainerGenerator;
						if (withBlock != null)
						{
							// Registers only when the owner's generator for this panel is the
							// owner's own generator, meaning this panel hosts the owner's items
							// directly.
							if (withBlock == withBlock.GetItemContainerGeneratorForPanel(this))
							{
								_Owner1.InternalItemsHost = this;
							}
						}
					}
				}
			}
			else
			{
				// Unregisters only if the owner still points at this panel. It then drops the
				// cache so that a later change of host looks the owner up again.
				if (Owner != null && Owner.InternalItemsHost == this)
				{
					Owner.InternalItemsHost = null;
				}

				_Owner = null;
			}
		}

		protected override Size MeasureOverride(Size availableSize)
		{
			// Checks the cached field, so the grid layout applies only after Owner has been read.
			// Until then the base measure is used.
			if (_Owner is object)
			{
				double columnWidth = GetComputedColumnWidth(availableSize.Width);
				double lineHeight = GetComputedMinuteHeight(availableSize.Height);
				foreach (WeekCalendarPeriod child in InternalChildren)
				{
					child.UpdateLayoutDetails(lineHeight, columnWidth);
					child.Measure(availableSize);
				}

				// The desired size is the whole grid. For example, 7 days of 100 px by 600 minutes
				// at 1 px per minute gives 700 × 600.
				var gridWidth = columnWidth * _Owner.GetDayCount();
				var gridHeight = lineHeight * _Owner.TotalMinutes;
				availableSize.Width = gridWidth;
				availableSize.Height = gridHeight;
				return availableSize;
			}
			else
			{
				return base.MeasureOverride(availableSize);
			}
		}

		protected override Size ArrangeOverride(Size finalSize)
		{
			if (_Owner is object)
			{
				double columnWidth = GetComputedColumnWidth(finalSize.Width);
				double lineHeight = GetComputedMinuteHeight(finalSize.Height);
				foreach (WeekCalendarPeriod period in InternalChildren)
				{
					period.UpdateLayoutDetails(lineHeight, columnWidth);
					var dayIndex = _Owner.GetDayIndex(period.Day);
					// Periods whose day is not shown get a negative index and are not arranged.
					if (dayIndex >= 0)
					{
						// Offset is BeginTime minutes after TimeBegin over TotalMinutes times the
						// height.
						var offsetY = (period.BeginTime - _Owner.TimeBegin).TotalMinutes / _Owner.TotalMinutes * finalSize.Height;
						var panelHeight = period.GetTotalMinutes() * lineHeight;
						// For example, TimeBegin 8:00, BeginTime 9:30, 600 total minutes on 600
						// px, and column 2 at 100 px place the period at (200, 90).
						var rect = new Rect(dayIndex * columnWidth, offsetY, columnWidth, panelHeight);
						period.Arrange(rect);
					}
				}
			}

			return finalSize;
		}

		protected override void OnRender(DrawingContext dc)
		{
			if (Owner is object)
			{
				// With neither brush set, no grid is drawn. A null pen adds no lines, because the
				// interval builders skip it.
				if (Owner.MajorLineBrush is object || Owner.MinorLineBrush is object)
				{
					var majorLine = GetMajorLinePen();
					var minorLine = GetMinorLinePen();
					var guidelineSet = new GuidelineSet();
					var timeIntervals = GetTimeIntervals(guidelineSet, majorLine, minorLine);
					var columnIntervals = GetColumnIntervals(guidelineSet, majorLine);
					dc.PushGuidelineSet(guidelineSet);
					foreach (var interval in timeIntervals)
					{
						dc.DrawLine(interval.IsMajor ? majorLine : minorLine, new Point(0.0d, interval.Value), new Point(RenderSize.Width, interval.Value));
					}

					foreach (var interval in columnIntervals)
						dc.DrawLine(majorLine, new Point(interval.Value, 0.0d), new Point(interval.Value, RenderSize.Height));
					dc.Pop();
				}
			}

			base.OnRender(dc);
		}

		protected Pen GetMajorLinePen()
		{
			// Pens are frozen so that rendering can reuse them without change tracking. A null
			// result means that kind of line is not drawn.
			if (Owner.MajorLineBrush is object)
			{
				var majorLine = new Pen(Owner.MajorLineBrush, 1.0d);
				majorLine.Freeze();
				return majorLine;
			}

			return null;
		}

		protected Pen GetMinorLinePen()
		{
			if (Owner.MinorLineBrush is object)
			{
				var minorLine = new Pen(Owner.MinorLineBrush, 1.0d);
				minorLine.Freeze();
				return minorLine;
			}

			return null;
		}

		private IEnumerable<WeekCalendarInterval> GetTimeIntervals(GuidelineSet guidelines, Pen majorPen, Pen minorPen)
		{
			// Lines are keyed by their y position, so an hour line at the same y as a minor line
			// replaces it.
			var intervals = new Dictionary<double, WeekCalendarInterval>();
			var totalMinutes = _Owner.TotalMinutes;
			var factor = RenderSize.Height / totalMinutes;
			if (minorPen is object && _Owner.MinorLineIntervalMinutes >= 2 && _Owner.MinorLineIntervalMinutes < 60)
			{
				var half = minorPen.Thickness * 0.5d;
				var start = _Owner.TimeBegin.Minutes % _Owner.MinorLineIntervalMinutes * factor;
				var endLoop = (int)Math.Floor((totalMinutes - start) / _Owner.MinorLineIntervalMinutes);
				var minute = start;
				for (int i = 0, loopTo = endLoop; i <= loopTo; i++)
				{
					var interval = new WeekCalendarInterval(false, minute * factor);
					intervals.Add(interval.Value, interval);
					guidelines.GuidelinesY.Add(interval.Value + half);
					minute += _Owner.MinorLineIntervalMinutes;
				}
			}

			if (majorPen is object)
			{
				// half2 is the offset the minor guideline at that y was added with, so the
				// duplicate guideline can be removed.
				var half2 = minorPen is null ? 0.0d : minorPen.Thickness * 0.5d;
				var half = majorPen.Thickness * 0.5d;
				var endLoop = (int)Math.Floor(totalMinutes / 60.0d);
				var hour = 0.0d;
				// The loop runs from minute 0 at TimeBegin through endLoop + 1. For example, 600
				// total minutes gives 12 lines at 0, 60, …, 660 minutes.
				for (int i = 0, loopTo1 = endLoop + 1; i <= loopTo1; i++)
				{
					var interval = new WeekCalendarInterval(true, hour * factor);
					if (intervals.ContainsKey(interval.Value))
					{
						intervals[interval.Value] = interval;
						guidelines.GuidelinesY.Remove(interval.Value + half2);
					}
					else
					{
						intervals.Add(interval.Value, interval);
					}

					guidelines.GuidelinesY.Add(interval.Value + half);
					hour += 60.0d;
				}
			}

			return intervals.Values;
		}

		/// <summary>
		/// Adds days + 1 vertical lines starting at x = 0. An infinite DayWidth spreads ActualWidth
		/// over the days; for example, 705 px over 7 days floors to 100 px, giving lines at 0
		/// through 700.
		/// </summary>
		private IEnumerable<WeekCalendarInterval> GetColumnIntervals(GuidelineSet guidelines, Pen majorPen)
		{
			var intervals = new List<WeekCalendarInterval>();
			if (majorPen is object)
			{
				var half = majorPen.Thickness * 0.5d;
				var days = _Owner.GetDayCount();
				var width = _Owner.DayWidth;
				if (_Owner.DayWidth == double.PositiveInfinity)
				{
					if (days > 0)
						width = Math.Floor(ActualWidth / days);
				}

				var posX = 0.0d;
				for (int i = 0, loopTo = days; i <= loopTo; i++)
				{
					intervals.Add(new WeekCalendarInterval(true, posX));
					guidelines.GuidelinesX.Add(posX + half);
					posX += width;
				}
			}

			return intervals;
		}

		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
		{
			// Only presses on the panel's own background, not on a period inside it, start a
			// gesture. Capturing the mouse keeps move and release events arriving after the
			// pointer leaves the panel.
			if (e.OriginalSource is WeekCalendarPeriodPanel)
			{
				e.Handled = true;
				_MouseDownPoint = e.GetPosition(this);
				CaptureMouse();
			}

			base.OnMouseLeftButtonDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			var pos = e.GetPosition(this);
			// Once past the system drag distance it stays set until the button is released.
			IsDragging = _MouseDownPoint.HasValue && (IsDragging || IsDragGesture(pos));
			if (IsDragging)
			{
				e.Handled = true;
				// The first drag move creates the period at the press point; later moves only
				// resize it.
				EnsureDragPeriod();
				UpdateDragPeriod(pos);
			}

			base.OnMouseMove(e);
		}

		protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
		{
			if (e.OriginalSource is WeekCalendarPeriodPanel && _MouseDownPoint.HasValue)
			{
				e.Handled = true;
				// A release after a drag finishes the new period; a release without a drag adds a
				// period at the clicked slot.
				if (IsDragging)
				{
					EndDragPeriod();
				}
				else
				{
					CreateClickPeriod();
				}

				_MouseDownPoint = null;
				ReleaseMouseCapture();
			}

			// State is reset on every release, including releases over a period, so no drag
			// outlives the button press.
			_MouseDownPoint = null;
			IsDragging = false;
			base.OnMouseLeftButtonUp(e);
		}

		private void EnsureDragPeriod()
		{
			if (_NewPeriod is null)
			{
				var day = GetDayFromPosition(_MouseDownPoint.Value);
				// For example, a 15-minute interval and a press at 9:07 round to 9:00, giving
				// 9:00–9:15. If AddPeriod returns null, the next move tries again.
				var startTime = GetSnappedTime(_MouseDownPoint.Value, SnapMode.Round);
				var endTime = startTime + new TimeSpan(0, _Owner.MinEditIntervalMinutes, 0);
				_NewPeriod = _Owner.AddPeriod(day, startTime, endTime);
				_NewPeriod?.UpdateIsNew(true);
			}
		}

		private void UpdateDragPeriod(Point pos)
		{
			if (_NewPeriod is object)
			{
				var downTime = GetSnappedTime(_MouseDownPoint.Value, SnapMode.Round);
				var posTime = GetSnappedTime(pos, SnapMode.Round);
				// Dragging upward makes the pointer time the begin. Spans shorter than
				// MinEditIntervalMinutes keep the previous bounds.
				if (posTime < downTime)
				{
					if (IsValidInterval(posTime, downTime))
					{
						_NewPeriod.BeginTime = posTime;
						_NewPeriod.EndTime = downTime;
					}
				}
				else if (IsValidInterval(downTime, posTime))
				{
					_NewPeriod.BeginTime = downTime;
					_NewPeriod.EndTime = posTime;
				}
			}
		}

		public bool IsValidInterval(TimeSpan startTime, TimeSpan endTime)
		{
			var interval = endTime - startTime;
			// Duration drops the sign, so the order of the arguments does not matter. For example,
			// 9:00 and 9:10 against a 15-minute minimum are invalid.
			interval = interval.Duration();
			return interval.TotalMinutes >= _Owner.MinEditIntervalMinutes;
		}

		private void EndDragPeriod()
		{
			var period = _NewPeriod;
			// The field is cleared before UpdateIsNew so that the next drag creates a fresh
			// period.
			_NewPeriod = null;
			period?.UpdateIsNew(false);
		}

		private void CreateClickPeriod()
		{
			var day = GetDayFromPosition(_MouseDownPoint.Value);
			// Flooring makes the clicked slot start the period; for example, 30-minute snapping
			// and a click at 9:50 start it at 9:30. The end is not clamped here.
			var startTime = GetSnappedTime(_MouseDownPoint.Value, SnapMode.Floor);
			var span = startTime + new TimeSpan(0, _Owner.AddPeriodMinutes, 0);
			_Owner.AddPeriod(day, startTime, span);
		}

		private bool IsDragGesture(Point point)
		{
			// | binds tighter than &&, so this is true when a press exists and either axis has
			// moved past the system drag distance.
			return _MouseDownPoint.HasValue && (Math.Abs(point.X - _MouseDownPoint.Value.X) > SystemParameters.MinimumHorizontalDragDistance) | (Math.Abs(point.Y - _MouseDownPoint.Value.Y) > SystemParameters.MinimumVerticalDragDistance);
		}

		public TimeSpan GetSnappedTime(Point point, SnapMode mode = SnapMode.Round)
		{
			return GetSnappedTime(point.Y, mode);
		}

		public TimeSpan GetSnappedTime(double yPos, SnapMode mode = SnapMode.Round)
		{
			// Converts y into minutes using the actual height. For example, 600 px for 600
			// minutes, y 90 and TimeBegin 8:00 give 9:30 before snapping.
			var factor = ActualHeight / _Owner.TotalMinutes;
			var totalMinutes = yPos / factor;
			var unsnappedTime = _Owner.TimeBegin + TimeSpan.FromMinutes(totalMinutes);
			return GetSnappedTime(unsnappedTime, mode);
		}

		public TimeSpan GetSnappedTime(TimeSpan unsnappedTime, SnapMode mode = SnapMode.Round)
		{
			TimeSpan snappedTime;
			var t1 = unsnappedTime;
			if (_Owner.MinEditIntervalMinutes == 60)
			{
				// An interval of 60 snaps to a whole hour by mode, e.g. 9:30 becomes 10:00 when
				// rounding and 9:00 when flooring.
				t1 = (mode == SnapMode.Round ? unsnappedTime.Minutes >= 30 : mode == SnapMode.Ceiling && unsnappedTime.Minutes > 0) ? new TimeSpan(unsnappedTime.Hours + 1, 0, 0) : new TimeSpan(unsnappedTime.Hours, 0, 0);
			}
			else if (_Owner.MinEditIntervalMinutes > 0)
			{
				// Only the minute-of-hour part is snapped, and seconds are dropped. A result of 60
				// minutes carries into the next hour; for example, 15-minute rounding turns 9:53
				// into 10:00.
				var minutes = (double)unsnappedTime.Minutes / (double)_Owner.MinEditIntervalMinutes;
				int newMinutes;
				switch (mode)
				{
					case SnapMode.Floor:
						{
							minutes = Math.Floor(minutes);
							break;
						}

					case SnapMode.Round:
						{
							minutes = Math.Round(minutes);
							break;
						}

					case SnapMode.Ceiling:
						{
							minutes = Math.Ceiling(minutes);
							break;
						}
				}

				newMinutes = (int)(Math.Round(minutes) * _Owner.MinEditIntervalMinutes);
				t1 = new TimeSpan(unsnappedTime.Days, unsnappedTime.Hours, newMinutes, 0);
			}

			// The result is clamped to TimeBegin..TimeEnd. With an interval of zero or less, the
			// time is only clamped, not snapped.
			if (t1 < _Owner.TimeBegin)
			{
				snappedTime = _Owner.TimeBegin;
			}
			else if (t1 > _Owner.TimeEnd)
			{
				snappedTime = _Owner.TimeEnd;
			}
			else
			{
				snappedTime = t1;
			}

			return snappedTime;
		}

		public DayOfWeek GetDayFromPosition(Point pos)
		{
			return GetDayFromPosition(pos.X, ActualWidth);
		}

		public DayOfWeek GetDayFromPosition(Point pos, double width)
		{
			return GetDayFromPosition(pos.X, width);
		}

		public DayOfWeek GetDayFromPosition(double xPos, double width)
		{
			var columnWidth = GetComputedColumnWidth(width);
			// For example, x 250 in 100 px columns gives index 2, which the owner maps to a day.
			var dayIndex = (int)Math.Floor(xPos / columnWidth);
			return _Owner.GetDay(dayIndex);
		}

		public double GetComputedColumnWidth(double width)
		{
			double columnWidth;
			if (double.IsInfinity(_Owner.DayWidth))
			{
				columnWidth = width / _Owner.GetDayCount();
			}
			else
			{
				columnWidth = _Owner.DayWidth;
			}

			return columnWidth;
		}

		public double GetComputedMinuteHeight(double height)
		{
			double minuteHeight;
			// An infinite HourHeight stretches the minutes over the given height. Otherwise, for
			// example, HourHeight 90 gives 1.5 px per minute.
			if (_Owner.HourHeight == double.PositiveInfinity)
			{
				minuteHeight = height / _Owner.TotalMinutes;
			}
			else
			{
				minuteHeight = _Owner.HourHeight / 60.0d;
			}

			return minuteHeight;
		}

		/// <summary>
		/// Set by a background press and cleared when the button is released.
		/// </summary>
		private Point? _MouseDownPoint;

		/// <summary>
		/// The period being created by the current drag, or null when no drag is in progress.
		/// </summary>
		private WeekCalendarPeriod _NewPeriod;

		public enum SnapMode
		{
			Floor = 0,
			Round = 1,
			Ceiling = 2
		}
	}
}
