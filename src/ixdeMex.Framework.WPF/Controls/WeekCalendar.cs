/*
 * Hosts a week-schedule ItemsControl whose items are periods, each wrapped in a WeekCalendarPeriod
 * container and laid out by a WeekCalendarPeriodPanel. Dependency properties describe the visible
 * days, the time window, sizes, edit permissions and grid-line brushes. Their change callbacks
 * keep two cached values in step: the day list and the minute span. Adding and deleting periods go
 * through the Items collection's editable view, and BindingCache is built lazily and reset
 * whenever ItemsSource is replaced. GetDayIndex, GetDay, GetDayCount and TotalMinutes expose those
 * cached values as public members.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
	public class WeekCalendar : ItemsControl
	{
		/// <summary>
		/// Sunday-first default for Days. The constructor also copies it into _ComputedDays,
		/// because a property's default value never raises its change callback.
		/// </summary>
		private static readonly DayOfWeek[] _DefaultDays = new DayOfWeek[7]
		{
			DayOfWeek.Sunday,
			DayOfWeek.Monday,
			DayOfWeek.Tuesday,
			DayOfWeek.Wednesday,
			DayOfWeek.Thursday,
			DayOfWeek.Friday,
			DayOfWeek.Saturday
		};

		/// <summary>
		/// Private List copy of Days, rebuilt by OnDaysChanged, so index lookups work on a list
		/// even when Days is a lazy or read-only enumerable.
		/// </summary>
		private List<DayOfWeek> _ComputedDays;

		private WeekCalendarBindingCache _BindingCache;

		private WeekCalendarPeriodPanel _InternalItemsHost;

		/// <summary>
		/// Whole minutes between TimeBegin and TimeEnd, recomputed by UpdateTotalMinutes whenever
		/// either of them changes.
		/// </summary>
		private double _TotalMinutes;

		public static readonly DependencyProperty DaysProperty;

		public static readonly DependencyProperty TimeBeginProperty;

		public static readonly DependencyProperty TimeEndProperty;

		public static readonly DependencyProperty DayWidthProperty;

		public static readonly DependencyProperty HourHeightProperty;

		public static readonly DependencyProperty HourHeaderWidthProperty;

		public static readonly DependencyProperty CanUserAddPeriodProperty;

		public static readonly DependencyProperty CanUserEditPeriodProperty;

		public static readonly DependencyProperty CanUserDeletePeriodProperty;

		public static readonly DependencyProperty MinEditIntervalMinutesProperty;

		public static readonly DependencyProperty AddPeriodMinutesProperty;

		public static readonly DependencyProperty MajorLineBrushProperty;

		public static readonly DependencyProperty MinorLineBrushProperty;

		public static readonly DependencyProperty MinorLineIntervalMinutesProperty;

		private Binding _DayBinding;

		private Binding _BeginTimeBinding;

		private Binding _EndTimeBinding;

		/// <summary>
		/// Created on first access and then kept; OnItemsSourceChanged resets this same instance
		/// rather than replacing it.
		/// </summary>
		protected WeekCalendarBindingCache BindingCache
		{
			get
			{
				if (_BindingCache == null)
				{
					_BindingCache = new WeekCalendarBindingCache(this);
				}
				return _BindingCache;
			}
		}

		/// <summary>
		/// Not assigned anywhere in this class. While it is null, UpdateInternalItemsHostVisual
		/// does nothing and PrepareContainerForItemOverride passes null to each period.
		/// </summary>
		public WeekCalendarPeriodPanel InternalItemsHost
		{
			get
			{
				return _InternalItemsHost;
			}
			set
			{
				if (_InternalItemsHost != value)
				{
					_InternalItemsHost = value;
				}
			}
		}

		public double TotalMinutes
		{
			get
			{
				return _TotalMinutes;
			}
			private set
			{
				_TotalMinutes = value;
			}
		}

		public IEnumerable<DayOfWeek> Days
		{
			get
			{
				return (IEnumerable<DayOfWeek>)GetValue(DaysProperty);
			}
			set
			{
				SetValue(DaysProperty, value);
			}
		}

		/// <summary>
		/// Copies the new sequence into a fresh list. A null Days leaves an empty list, so
		/// GetDayCount returns 0 and GetDayIndex returns -1 for every day.
		/// </summary>
		private static void OnDaysChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			List<DayOfWeek> list = new List<DayOfWeek>();
			if (e.NewValue != null)
			{
				list.AddRange((IEnumerable<DayOfWeek>)e.NewValue);
			}
			((WeekCalendar)d)._ComputedDays = list;
		}

		public TimeSpan TimeBegin
		{
			get
			{
				return (TimeSpan)GetValue(TimeBeginProperty);
			}
			set
			{
				SetValue(TimeBeginProperty, value);
			}
		}

		private static void OnTimeBeginChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((WeekCalendar)d).UpdateTotalMinutes();
		}

		public TimeSpan TimeEnd
		{
			get
			{
				return (TimeSpan)GetValue(TimeEndProperty);
			}
			set
			{
				SetValue(TimeEndProperty, value);
			}
		}

		private static void OnTimeEndChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((WeekCalendar)d).UpdateTotalMinutes();
		}

		public double DayWidth
		{
			get
			{
				return Conversions.ToDouble(GetValue(DayWidthProperty));
			}
			set
			{
				SetValue(DayWidthProperty, value);
			}
		}

		private static void OnDayWidthChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		public double HourHeight
		{
			get
			{
				return Conversions.ToDouble(GetValue(HourHeightProperty));
			}
			set
			{
				SetValue(HourHeightProperty, value);
			}
		}

		private static void OnHourHeightChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		public double HourHeaderWidth
		{
			get
			{
				return Conversions.ToDouble(GetValue(HourHeaderWidthProperty));
			}
			set
			{
				SetValue(HourHeaderWidthProperty, value);
			}
		}

		private static void OnHourHeaderWidthChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		public bool CanUserAddPeriod
		{
			get
			{
				return Conversions.ToBoolean(GetValue(CanUserAddPeriodProperty));
			}
			set
			{
				SetValue(CanUserAddPeriodProperty, value);
			}
		}

		public bool CanUserEditPeriod
		{
			get
			{
				return Conversions.ToBoolean(GetValue(CanUserEditPeriodProperty));
			}
			set
			{
				SetValue(CanUserEditPeriodProperty, value);
			}
		}

		public bool CanUserDeletePeriod
		{
			get
			{
				return Conversions.ToBoolean(GetValue(CanUserDeletePeriodProperty));
			}
			set
			{
				SetValue(CanUserDeletePeriodProperty, value);
			}
		}

		public int MinEditIntervalMinutes
		{
			get
			{
				return Conversions.ToInteger(GetValue(MinEditIntervalMinutesProperty));
			}
			set
			{
				SetValue(MinEditIntervalMinutesProperty, value);
			}
		}

		private static void OnMinEditIntervalMinutesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		/// <summary>
		/// Clamps to 1..60 and snaps a value that does not divide 60 to 60 over its rounded steps
		/// per hour, using integer division. Example: 7 gives 60/7 ≈ 8.57, rounded to 9, and 60/9 =
		/// 6; 25 gives 2.4 → 2 → 30; 45 gives 1.33 → 1 → 60. Divisors such as 15 pass through
		/// unchanged, zero or negative becomes 1, and anything above 60 becomes 60.
		/// </summary>
		private static object CoerceMinEditIntervalMinutes(DependencyObject d, object baseValue)
		{
			int num = Conversions.ToInteger(baseValue);
			return (num <= 60) ? ((num >= 1) ? ((60 % num > 0) ? checked(60 / (int)Math.Round(60.0 / (double)num)) : num) : 1) : 60;
		}

		public int AddPeriodMinutes
		{
			get
			{
				return Conversions.ToInteger(GetValue(AddPeriodMinutesProperty));
			}
			set
			{
				SetValue(AddPeriodMinutesProperty, value);
			}
		}

		public System.Windows.Media.Brush MajorLineBrush
		{
			get
			{
				return (System.Windows.Media.Brush)GetValue(MajorLineBrushProperty);
			}
			set
			{
				SetValue(MajorLineBrushProperty, value);
			}
		}

		private static void OnMajorLineBrushChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((WeekCalendar)d).UpdateInternalItemsHostVisual();
		}

		public System.Windows.Media.Brush MinorLineBrush
		{
			get
			{
				return (System.Windows.Media.Brush)GetValue(MinorLineBrushProperty);
			}
			set
			{
				SetValue(MinorLineBrushProperty, value);
			}
		}

		private static void OnMinorLineBrushChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((WeekCalendar)d).UpdateInternalItemsHostVisual();
		}

		public int MinorLineIntervalMinutes
		{
			get
			{
				return Conversions.ToInteger(GetValue(MinorLineIntervalMinutesProperty));
			}
			set
			{
				SetValue(MinorLineIntervalMinutesProperty, value);
			}
		}

		private static void OnMinorLineIntervalMinutesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		/// <summary>
		/// Same rule as CoerceMinEditIntervalMinutes, so the default 30 is kept and 40 becomes 60 /
		/// Math.Round(1.5) = 60 / 2 = 30.
		/// </summary>
		private static object CoerceMinorLineIntervalMinutes(DependencyObject d, object baseValue)
		{
			int num = Conversions.ToInteger(baseValue);
			return (num <= 60) ? ((num >= 1) ? ((60 % num > 0) ? checked(60 / (int)Math.Round(60.0 / (double)num)) : num) : 1) : 60;
		}

		/// <summary>
		/// A plain CLR property, not a dependency property, so it cannot be styled or bound.
		/// CanAddPeriod refuses to add while this or either time binding is null.
		/// </summary>
		public Binding DayBinding
		{
			get
			{
				return _DayBinding;
			}
			set
			{
				_DayBinding = value;
			}
		}

		public Binding BeginTimeBinding
		{
			get
			{
				return _BeginTimeBinding;
			}
			set
			{
				_BeginTimeBinding = value;
			}
		}

		public Binding EndTimeBinding
		{
			get
			{
				return _EndTimeBinding;
			}
			set
			{
				_EndTimeBinding = value;
			}
		}

		/// <summary>
		/// Registers every dependency property with its default, change callback and coercion. It
		/// also makes WeekCalendarPeriodPanel the default items panel, unless a style supplies
		/// another ItemsPanel.
		/// </summary>
		static WeekCalendar()
		{
			DaysProperty = DependencyProperty.Register(nameof(Days), typeof(IEnumerable<DayOfWeek>), typeof(WeekCalendar), new FrameworkPropertyMetadata(_DefaultDays, OnDaysChanged));
			// ValidateTime makes SetValue throw for a value outside 0 to 24 hours, so an invalid
			// time never reaches OnTimeBeginChanged.
			TimeBeginProperty = DependencyProperty.Register(nameof(TimeBegin), typeof(TimeSpan), typeof(WeekCalendar), new FrameworkPropertyMetadata(new TimeSpan(0, 0, 0), OnTimeBeginChanged), ValidateTime);
			// The default end of 24:00 passes ValidateTime because exactly 24 hours is allowed.
			// With the 00:00 default begin, this gives a TotalMinutes of 1440.
			TimeEndProperty = DependencyProperty.Register(nameof(TimeEnd), typeof(TimeSpan), typeof(WeekCalendar), new FrameworkPropertyMetadata(new TimeSpan(24, 0, 0), OnTimeEndChanged), ValidateTime);
			DayWidthProperty = DependencyProperty.Register(nameof(DayWidth), typeof(double), typeof(WeekCalendar), new FrameworkPropertyMetadata(double.PositiveInfinity, OnDayWidthChanged));
			// With the default of 38, WeekCalendarHoursPanel uses 38/60 ≈ 0.633 units per minute.
			// Only PositiveInfinity makes it spread the hours over the available height instead.
			HourHeightProperty = DependencyProperty.Register(nameof(HourHeight), typeof(double), typeof(WeekCalendar), new FrameworkPropertyMetadata(38.0, OnHourHeightChanged));
			HourHeaderWidthProperty = DependencyProperty.Register(nameof(HourHeaderWidth), typeof(double), typeof(WeekCalendar), new FrameworkPropertyMetadata(60.0, OnHourHeaderWidthChanged));
			CanUserAddPeriodProperty = DependencyProperty.Register(nameof(CanUserAddPeriod), typeof(bool), typeof(WeekCalendar), new FrameworkPropertyMetadata(true));
			CanUserEditPeriodProperty = DependencyProperty.Register(nameof(CanUserEditPeriod), typeof(bool), typeof(WeekCalendar), new FrameworkPropertyMetadata(true));
			CanUserDeletePeriodProperty = DependencyProperty.Register(nameof(CanUserDeletePeriod), typeof(bool), typeof(WeekCalendar), new FrameworkPropertyMetadata(true));
			MinEditIntervalMinutesProperty = DependencyProperty.Register(nameof(MinEditIntervalMinutes), typeof(int), typeof(WeekCalendar), new FrameworkPropertyMetadata(1, OnMinEditIntervalMinutesChanged, CoerceMinEditIntervalMinutes));
			AddPeriodMinutesProperty = DependencyProperty.Register(nameof(AddPeriodMinutes), typeof(int), typeof(WeekCalendar), new FrameworkPropertyMetadata(60));
			MajorLineBrushProperty = DependencyProperty.Register(nameof(MajorLineBrush), typeof(System.Windows.Media.Brush), typeof(WeekCalendar), new FrameworkPropertyMetadata(null, OnMajorLineBrushChanged));
			MinorLineBrushProperty = DependencyProperty.Register(nameof(MinorLineBrush), typeof(System.Windows.Media.Brush), typeof(WeekCalendar), new FrameworkPropertyMetadata(null, OnMinorLineBrushChanged));
			MinorLineIntervalMinutesProperty = DependencyProperty.Register(nameof(MinorLineIntervalMinutes), typeof(int), typeof(WeekCalendar), new FrameworkPropertyMetadata(30, OnMinorLineIntervalMinutesChanged, CoerceMinorLineIntervalMinutes));
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(WeekCalendar), new FrameworkPropertyMetadata(typeof(WeekCalendar)));
			FrameworkElementFactory frameworkElementFactory = new FrameworkElementFactory(typeof(WeekCalendarPeriodPanel));
			ItemsPanelProperty.OverrideMetadata(typeof(WeekCalendar), new FrameworkPropertyMetadata(new ItemsPanelTemplate(frameworkElementFactory)));
		}

		/// <summary>
		/// Seeds the day list and minute span from the defaults, since change callbacks run only on
		/// later changes.
		/// </summary>
		public WeekCalendar()
		{
			_ComputedDays = new List<DayOfWeek>(_DefaultDays);
			UpdateTotalMinutes();
		}

		/// <summary>
		/// Accepts TimeSpans from 0 to 24 hours inclusive: 24:00 is valid, but 24:01 or any
		/// negative span is rejected.
		/// </summary>
		private static bool ValidateTime(object value)
		{
			TimeSpan timeSpan = (TimeSpan)value;
			return timeSpan.TotalHours >= 0.0 && timeSpan.TotalHours <= 24.0;
		}

		/// <summary>
		/// Items that are already WeekCalendarPeriod objects are shown directly. Any other item
		/// gets a new WeekCalendarPeriod from GetContainerForItemOverride.
		/// </summary>
		protected override bool IsItemItsOwnContainerOverride(object item)
		{
			return item is WeekCalendarPeriod;
		}

		protected override DependencyObject GetContainerForItemOverride()
		{
			return new WeekCalendarPeriod();
		}

		/// <summary>
		/// Base preparation runs first; then the period receives its data item, this calendar and
		/// the current items host.
		/// </summary>
		protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
		{
			base.PrepareContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
			((WeekCalendarPeriod)element).PreparePeriod(RuntimeHelpers.GetObjectValue(item), this, InternalItemsHost);
		}

		protected override void ClearContainerForItemOverride(DependencyObject element, object item)
		{
			base.ClearContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
			((WeekCalendarPeriod)element).ClearPeriod(RuntimeHelpers.GetObjectValue(item));
		}

		/// <summary>
		/// Duration makes the span absolute, so a TimeBegin later than TimeEnd gives the same
		/// positive value. Math.Floor drops leftover seconds, e.g. 08:00 to 17:30:45 gives 570.
		/// </summary>
		private void UpdateTotalMinutes()
		{
			_TotalMinutes = Math.Floor((TimeEnd - TimeBegin).Duration().TotalMinutes);
		}

		/// <summary>
		/// Returns -1 for a day that is not in Days.
		/// </summary>
		public int GetDayIndex(DayOfWeek day)
		{
			return _ComputedDays.IndexOf(day);
		}

		/// <summary>
		/// The List indexer throws ArgumentOutOfRangeException for an index outside
		/// 0..GetDayCount()-1.
		/// </summary>
		public DayOfWeek GetDay(int index)
		{
			return _ComputedDays[index];
		}

		public int GetDayCount()
		{
			return _ComputedDays.Count;
		}

		/// <summary>
		/// AddNew must be allowed by the Items editable view, and all three bindings must be set,
		/// since AddPeriod passes the day and both times to BindingCache for the new item.
		/// </summary>
		public bool CanAddPeriod()
		{
			return ((IEditableCollectionView)Items).CanAddNew && DayBinding != null && BeginTimeBinding != null && EndTimeBinding != null;
		}

		/// <summary>
		/// Creates the item through the editable view and fills in the day and times via
		/// BindingCache.UpdateItem before CommitNew, so the committed item already carries them. It
		/// then returns the container the generator holds for the item, or null when CanAddPeriod
		/// is false.
		/// </summary>
		public WeekCalendarPeriod AddPeriod(DayOfWeek day, TimeSpan startTime, TimeSpan endTime)
		{
			WeekCalendarPeriod result;
			if (CanAddPeriod())
			{
				ItemCollection items = Items;
				object obj = RuntimeHelpers.GetObjectValue(((IEditableCollectionView)items).AddNew());
				BindingCache.UpdateItem(RuntimeHelpers.GetObjectValue(obj), day, startTime, endTime);
				((IEditableCollectionView)items).CommitNew();
				// ContainerFromItem returns null while no container exists for the item, so a
				// caller can get null even after a successful add.
				result = (WeekCalendarPeriod)ItemContainerGenerator.ContainerFromItem(RuntimeHelpers.GetObjectValue(obj));
			}
			else
			{
				result = null;
			}
			return result;
		}

		/// <summary>
		/// Returns true unconditionally, so DeletePeriod always goes on to remove the item.
		/// </summary>
		public bool CanDeletePeriod()
		{
			return true;
		}

		/// <summary>
		/// Maps the container back to its data item and removes that item through the editable
		/// view.
		/// </summary>
		public void DeletePeriod(WeekCalendarPeriod period)
		{
			if (CanDeletePeriod())
			{
				object obj = RuntimeHelpers.GetObjectValue(ItemContainerGenerator.ItemFromContainer(period));
				((IEditableCollectionView)Items).Remove(RuntimeHelpers.GetObjectValue(obj));
			}
		}

		/// <summary>
		/// After the base class has taken the new source, clears BindingCache so nothing built for
		/// the old items is reused.
		/// </summary>
		protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
		{
			base.OnItemsSourceChanged(oldValue, newValue);
			BindingCache.Reset();
		}

		/// <summary>
		/// Called by both line-brush callbacks so the items host redraws with the new brush. Does
		/// nothing before a host is assigned.
		/// </summary>
		protected void UpdateInternalItemsHostVisual()
		{
			if (InternalItemsHost != null)
			{
				InternalItemsHost.InvalidateVisual();
			}
		}
	}
}
