/*
 * Displays one day column's caption: the DayOfWeek it stands for plus that day's name in the
 * current culture. Both are read-only dependency properties, filled by PrepareHeader when
 * WeekCalendarHeadersPresenter prepares the container.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendarHeader : Control
	{
		private static readonly DependencyPropertyKey DayPropertyKey;

		public static readonly DependencyProperty DayProperty;

		private static readonly DependencyPropertyKey LocalizedDayPropertyKey;

		public static readonly DependencyProperty LocalizedDayProperty;

		public DayOfWeek Day
		{
			get
			{
				return (DayOfWeek)GetValue(DayProperty);
			}
			protected set
			{
				SetValue(DayPropertyKey, value);
			}
		}

		public string LocalizedDay
		{
			get
			{
				return Conversions.ToString(GetValue(LocalizedDayProperty));
			}
			protected set
			{
				SetValue(LocalizedDayPropertyKey, value);
			}
		}

		static WeekCalendarHeader()
		{
			// The keys stay private, so outside code can read Day and LocalizedDay or bind to
			// them, but only this class and its subclasses can set them.
			DayPropertyKey = DependencyProperty.RegisterReadOnly("Day", typeof(DayOfWeek), typeof(WeekCalendarHeader), new PropertyMetadata(DayOfWeek.Sunday));
			DayProperty = DayPropertyKey.DependencyProperty;
			LocalizedDayPropertyKey = DependencyProperty.RegisterReadOnly("LocalizedDay", typeof(string), typeof(WeekCalendarHeader), new PropertyMetadata((PropertyChangedCallback)null));
			LocalizedDayProperty = LocalizedDayPropertyKey.DependencyProperty;
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(WeekCalendarHeader), new FrameworkPropertyMetadata(typeof(WeekCalendarHeader)));
		}

		public void PrepareHeader(DayOfWeek day, WeekCalendar parent)
		{
			Day = day;
			// DateTimeFormatInfo.CurrentInfo follows the current thread culture, so under en-US
			// Monday is shown as "Monday".
			LocalizedDay = DateTimeFormatInfo.CurrentInfo.GetDayName(day);
		}

		public void ClearHeader()
		{
		}
	}
}
