/*
 * Stacks WeekCalendarHour children top to bottom, each as tall as its minute count times a
 * per-minute height. The owning WeekCalendar is looked up whenever the panel's visual parent
 * changes; until one is found, this panel neither measures nor arranges its children. The
 * per-minute height comes from the calendar's HourHeight, or, when that is infinite, from
 * spreading the available height over TotalMinutes.
 */
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendarHoursPanel : Panel
	{
		private WeekCalendar _Owner;

		protected override void OnVisualParentChanged(DependencyObject oldParent)
		{
			base.OnVisualParentChanged(oldParent);
			_Owner = TreeHelper.FindParent<WeekCalendar>(this);
		}

		/// <summary>
		/// Each child is offered the full width and its own minute-based height. The size returned
		/// comes from the base class, not from the children.
		/// </summary>
		protected override Size MeasureOverride(Size availableSize)
		{
			if (_Owner != null)
			{
				double computedMinuteHeight = GetComputedMinuteHeight(availableSize);
				IEnumerator enumerator = default(IEnumerator);
				try
				{
					enumerator = InternalChildren.GetEnumerator();
					while (enumerator.MoveNext())
					{
						// The cast throws for any child that is not a WeekCalendarHour.
						WeekCalendarHour weekCalendarHour = (WeekCalendarHour)enumerator.Current;
						double height = weekCalendarHour.GetTotalMinutes() * computedMinuteHeight;
						Size availableSize2 = new Size(availableSize.Width, height);
						weekCalendarHour.Measure(availableSize2);
					}
				}
				finally
				{
					if (enumerator is IDisposable)
					{
						(enumerator as IDisposable).Dispose();
					}
				}
			}
			return base.MeasureOverride(availableSize);
		}

		protected override Size ArrangeOverride(Size finalSize)
		{
			if (_Owner != null)
			{
				double computedMinuteHeight = GetComputedMinuteHeight(finalSize);
				double num = 0.0;
				IEnumerator enumerator = default(IEnumerator);
				try
				{
					enumerator = InternalChildren.GetEnumerator();
					while (enumerator.MoveNext())
					{
						WeekCalendarHour weekCalendarHour = (WeekCalendarHour)enumerator.Current;
						double num2 = weekCalendarHour.GetTotalMinutes() * computedMinuteHeight;
						Rect finalRect = new Rect(0.0, num, finalSize.Width, num2);
						weekCalendarHour.Arrange(finalRect);
						// Each row starts where the previous one ended. Example: at 0.633 per
						// minute, a 45-minute first row covers 0 to 28.5, and the next 60-minute
						// row starts at 28.5.
						num += num2;
					}
				}
				finally
				{
					if (enumerator is IDisposable)
					{
						(enumerator as IDisposable).Dispose();
					}
				}
			}
			return finalSize;
		}

		public double GetComputedMinuteHeight(Size totalSize)
		{
			return GetComputedMinuteHeight(totalSize.Height);
		}

		/// <summary>
		/// Reads _Owner, so it must be set before this is called. With HourHeight at
		/// PositiveInfinity, 1440 minutes over a height of 720 gives 0.5 per minute. Otherwise the
		/// result is HourHeight / 60, e.g. 38 / 60 ≈ 0.633, whatever the height passed in.
		/// </summary>
		public double GetComputedMinuteHeight(double actualHeight)
		{
			double result;
			if (_Owner.HourHeight == double.PositiveInfinity)
			{
				result = actualHeight / _Owner.TotalMinutes;
			}
			else
			{
				result = _Owner.HourHeight / 60.0;
			}
			return result;
		}
	}
}
