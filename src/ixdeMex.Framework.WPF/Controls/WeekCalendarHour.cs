/*
 * Represents one row of the hour column: its time, whether it is the first row, and whether it
 * starts off the hour. PrepareHour sets these from a time and the owning calendar. GetTotalMinutes
 * turns them into the minutes the row spans, which WeekCalendarHoursPanel multiplies by a
 * per-minute height to size and stack the rows.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendarHour : Control
	{
		private static readonly DependencyPropertyKey IsFirstPropertyKey;

		public static readonly DependencyProperty IsFirstProperty;

		private static readonly DependencyPropertyKey IsPartialPropertyKey;

		public static readonly DependencyProperty IsPartialProperty;

		private static readonly DependencyPropertyKey TimePropertyKey;

		public static readonly DependencyProperty TimeProperty;

		public bool IsFirst
		{
			get
			{
				return Conversions.ToBoolean(GetValue(IsFirstProperty));
			}
			protected set
			{
				SetValue(IsFirstPropertyKey, value);
			}
		}

		public bool IsPartial
		{
			get
			{
				return Conversions.ToBoolean(GetValue(IsPartialProperty));
			}
			protected set
			{
				SetValue(IsPartialPropertyKey, value);
			}
		}

		public TimeSpan Time
		{
			get
			{
				return (TimeSpan)GetValue(TimeProperty);
			}
			protected set
			{
				SetValue(TimePropertyKey, value);
			}
		}

		static WeekCalendarHour()
		{
			IsFirstPropertyKey = DependencyProperty.RegisterReadOnly("IsFirst", typeof(bool), typeof(WeekCalendarHour), new PropertyMetadata(false));
			IsFirstProperty = IsFirstPropertyKey.DependencyProperty;
			IsPartialPropertyKey = DependencyProperty.RegisterReadOnly("IsPartial", typeof(bool), typeof(WeekCalendarHour), new PropertyMetadata(false));
			IsPartialProperty = IsPartialPropertyKey.DependencyProperty;
			string obj = "Time";
			Type typeFromHandle = typeof(TimeSpan);
			Type typeFromHandle2 = typeof(WeekCalendarHour);
			TimeSpan defaultValue = default(TimeSpan);
			TimePropertyKey = DependencyProperty.RegisterReadOnly(obj, typeFromHandle, typeFromHandle2, new PropertyMetadata(defaultValue));
			TimeProperty = TimePropertyKey.DependencyProperty;
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(WeekCalendarHour), new FrameworkPropertyMetadata(typeof(WeekCalendarHour)));
		}

		/// <summary>
		/// IsFirst compares with parent.TimeBegin, so parent must not be null. IsPartial looks only
		/// at the minute part, so 08:30 is partial and 09:00 is not.
		/// </summary>
		public void PrepareHour(TimeSpan ts, WeekCalendar parent)
		{
			IsPartial = ts.Minutes != 0;
			Time = ts;
			IsFirst = ts == parent.TimeBegin;
		}

		public void ClearHour()
		{
		}

		/// <summary>
		/// Whole-hour rows span 60 minutes. A partial first row spans the rest of its hour, and a
		/// partial later row spans only its minutes. Example: a TimeBegin of 08:15 gives a first
		/// row of |60-15| = 45, and a later row at 17:30 gives |0-30| = 30.
		/// </summary>
		public double GetTotalMinutes()
		{
			int result;
			if (IsPartial)
			{
				int num = (IsFirst ? 60 : 0) - Time.Minutes;
				result = Math.Abs(num);
			}
			else
			{
				result = 60;
			}
			return result;
		}
	}
}
