namespace ixdeMex.Framework.WPF.Controls
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Controls.Primitives;
	using System.Windows.Data;
	using System.Windows.Input;
	using Microsoft.VisualBasic.CompilerServices;

	public class WeekCalendarHoursPresenter : ItemsControl
	{

		/// <summary>
		/// Creates a new hours presenter
		/// </summary>
		public WeekCalendarHoursPresenter() : base()
		{
		}

		/// <summary>
		/// Registers the default style and the items panel
		/// </summary>
		static WeekCalendarHoursPresenter()
		{
			// Register default style key
			DefaultStyleKeyProperty.OverrideMetadata(typeof(WeekCalendarHoursPresenter), new FrameworkPropertyMetadata(typeof(WeekCalendarHoursPresenter)));

			// Set our ItemsPanel
			var factory = new FrameworkElementFactory(typeof(WeekCalendarHoursPanel));
			ItemsPanelProperty.OverrideMetadata(typeof(WeekCalendarHoursPresenter), new FrameworkPropertyMetadata(new ItemsPanelTemplate(factory)));
		}

		// Stores the ParentCalendar, use ParentCalendar instead
		private WeekCalendar? _ParentCalendar;

		/// <summary>
		/// Gets the parennt calendar
		/// </summary>
		protected WeekCalendar? ParentCalendar
		{
			get
			{
				// The lookup is cached only once a parent has been found. A null result is not
				// stored, so the search runs again on the next access until the control is inside
				// a WeekCalendar.
				if (_ParentCalendar is null)
					_ParentCalendar = TreeHelper.FindParent<WeekCalendar>(this, false, null);

				return _ParentCalendar;
			}
		}

		/// <summary>
		/// Creates the ItemsControl.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
			// The hours are built here rather than in the constructor, because the parent calendar
			// can only be found once the control is in the visual tree.
			GenerateHours();
		}

		/// <summary>
		/// Returns a WeekCalendarHour container
		/// </summary>
		protected override DependencyObject GetContainerForItemOverride()
		{
			return new WeekCalendarHour();
		}

		/// <summary>
		/// Returns whether or not the item is its own container
		/// </summary>
		protected override bool IsItemItsOwnContainerOverride(object item)
		{
			return item is WeekCalendarHour;
		}

		/// <summary>
		/// Prepares the week calendar hour container for the given hour
		/// </summary>
		protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
		{
			base.PrepareContainerForItemOverride(element, item);
			// Items are assumed to be TimeSpan values, as produced by GenerateHours. Any other
			// item type fails this cast.
			var hour = (WeekCalendarHour)element;
			TimeSpan hourAsTime = (TimeSpan)item;

			hour.PrepareHour(hourAsTime, ParentCalendar);
		}

		/// <summary>
		/// Clears out the week calendar hour container
		/// </summary>
		protected override void ClearContainerForItemOverride(DependencyObject element, object item)
		{
			base.ClearContainerForItemOverride(element, item);
			var Hour = (WeekCalendarHour)element;
			Hour.ClearHour();
		}

		/// <summary>
		/// Generates the hours collection from owning calendar's begin-end time properties
		/// </summary>
		public void GenerateHours()
		{
			var Hours = new List<TimeSpan>();
			// Without a parent calendar, ItemsSource is still set, but to an empty list, so any
			// hours already shown are cleared.
			var calendar = ParentCalendar;

			if (calendar is not null)
			{
				TimeSpan begin = calendar.TimeBegin;
				TimeSpan end = calendar.TimeEnd;

				// Each slot is one hour after the previous one. After the first slot, the minutes
				// are dropped so that later slots fall on whole hours. For example, with a begin
				// of 08:30 and an end of 11:00, the slots are 08:30, 09:00 and 10:00. If the begin
				// is at or after the end, the list is empty.
				for (TimeSpan hour = begin; hour < end; hour = hour.Add(new TimeSpan(1, 0, 0)))
				{
					Hours.Add(hour);

					// Correct for time begin minutes
					if (hour.Minutes != 0)
						hour = hour.Subtract(new TimeSpan(0, hour.Minutes, 0));
				}
			}

			ItemsSource = Hours;
		}
	}

	[TemplatePart(Name = PART_TopThumbName, Type = typeof(FrameworkElement))]
	[TemplatePart(Name = PART_BtmThumbName, Type = typeof(FrameworkElement))]
	public class WeekCalendarPeriod : Control
	{

		#region "Constants"

		public const string PART_TopThumbName = "PART_TopThumb";
		public const string PART_BtmThumbName = "PART_BtmThumb";

		#endregion

		/// <summary>
	/// Contains the routed command static property for deleting the value
	/// </summary>
		public static readonly ICommand DeleteCommand = new RoutedCommand();

		private WeekCalendar? _Owner;
		private WeekCalendarPeriodPanel? _Panel;
		private FrameworkElement? _TopThumb;
		private FrameworkElement? _BtmThumb;
		private TimeSpan _OrginalTime;
		private double _ColumnWidth;
		private double _MinuteHeight;
		private Point? _MouseDownPoint;
		private object? _MouseDownSource;

		/// <summary>
		/// Gets / Sets the day of week for this period
		/// </summary>
		public DayOfWeek Day
		{
			get => (DayOfWeek)GetValue(DayProperty);


			set => SetValue(DayProperty, value);
		}

		/// <summary>
		/// Identities the DayProperty dependency property
		/// </summary>
		public static readonly DependencyProperty DayProperty = DependencyProperty.Register(nameof(Day), typeof(DayOfWeek), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(DayOfWeek.Sunday, OnDayChanged));

		private static void OnDayChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		/// <summary>
		/// Gets/Sets the time to begin this period of time on the defined day-of-week
		/// </summary>
		public TimeSpan BeginTime
		{
			get => (TimeSpan)GetValue(BeginTimeProperty);

			set => SetValue(BeginTimeProperty, value);
		}

		/// <summary>
		/// Identities the BeginTimeProperty dependency property
		/// </summary>
		public static readonly DependencyProperty BeginTimeProperty = DependencyProperty.Register(nameof(BeginTime), typeof(TimeSpan), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(new TimeSpan(0, 0, 0), FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender, OnBeginTimeChanged){ BindsTwoWayByDefault = true });

		private static void OnBeginTimeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		/// <summary>
		/// Gets/Sets the time to end this period of time on the defined day-of-week
		/// </summary>
		public TimeSpan EndTime
		{
			get => (TimeSpan)GetValue(EndTimeProperty);

			set => SetValue(EndTimeProperty, value);
		}

		/// <summary>
		/// Identities the EndTimeProperty dependency property
		/// </summary>
		public static readonly DependencyProperty EndTimeProperty = DependencyProperty.Register(nameof(EndTime), typeof(TimeSpan), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(new TimeSpan(0, 0, 0), FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender, OnEndTimeChanged){ BindsTwoWayByDefault = true});

		private static void OnEndTimeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
		}

		/// <summary>
		/// dependency property for IsNew
		/// </summary>
		private static readonly DependencyPropertyKey IsNewPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsNew), typeof(bool), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(false));

		public static readonly DependencyProperty IsNewProperty = IsNewPropertyKey.DependencyProperty;

		/// <summary>
		/// Gets/Sets whether or not the time period is new/unmodified
		/// </summary>
		public bool IsNew
		{
			get => Conversions.ToBoolean(GetValue(IsNewProperty));

			set => SetValue(IsNewPropertyKey, value);
		}

		private static readonly DependencyPropertyKey IsDraggingTopPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsDraggingTop), typeof(bool), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(false));

		/// <summary>
		/// dependency property for IsDraggingTopProperty
		/// </summary>
		public static readonly DependencyProperty IsDraggingTopProperty = IsDraggingTopPropertyKey.DependencyProperty;

		/// <summary>
		/// Gets/Sets whether or not the top thumb of the time period is being dragged by the user
		/// </summary>
		public bool IsDraggingTop
		{
			get => Conversions.ToBoolean(GetValue(IsDraggingTopProperty));

			set => SetValue(IsDraggingTopPropertyKey, value);
		}

		private static readonly DependencyPropertyKey IsDraggingBottomPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsDraggingBottom), typeof(bool), typeof(WeekCalendarPeriod), new FrameworkPropertyMetadata(false));

		/// <summary>
		/// The IsDraggingBottom dependency property
		/// </summary>
		public static readonly DependencyProperty IsDraggingBottomProperty = IsDraggingBottomPropertyKey.DependencyProperty;

		/// <summary>
		/// Gets/Sets whether or not the bottom thumb of the time period is being dragged by the user
		/// </summary>
		public bool IsDraggingBottom
		{
			get => Conversions.ToBoolean(GetValue(IsDraggingBottomProperty));

			set => SetValue(IsDraggingBottomPropertyKey, value);
		}

		/// <summary>
		/// Registers the default style and the delete command binding
		/// </summary>
		static WeekCalendarPeriod()
		{
			var type = typeof(WeekCalendarPeriod);
			DefaultStyleKeyProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(type));

			// Add class binding for our command
			CommandManager.RegisterClassCommandBinding(type, new CommandBinding(DeleteCommand, OnExecutedDelete, OnCanExecuteDelete));
		}

		public WeekCalendarPeriod() : base()
		{
			// The period takes keyboard focus so that it can receive the Delete key.
			Focusable = true;
		}

		/// <summary>
		/// Applies the template
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();

			// Get our template components
			_TopThumb = GetTemplateChild(PART_TopThumbName) as FrameworkElement;
			_BtmThumb = GetTemplateChild(PART_BtmThumbName) as FrameworkElement;
		}

		/// <summary>
		/// Prepares the period by applying a binding used when in new drag mode
		/// </summary>
		public void PreparePeriod(object item, WeekCalendar owner, WeekCalendarPeriodPanel panel)
		{
			_Owner = owner;
			_Panel = panel;

			// Day, begin and end are bound through the owner's bindings. Begin and end bind
			// two-way by default, so drag changes flow back to the item.
			ApplyBinding(owner.DayBinding, DayProperty);
			ApplyBinding(owner.BeginTimeBinding, BeginTimeProperty);
			ApplyBinding(owner.EndTimeBinding, EndTimeProperty);
		}

		/// <summary>
		/// Clears the period, right now It currently removes any bindings applied to the item
		/// </summary>
		public void ClearPeriod(object item)
		{
			// The bindings and the owner and panel references are removed so that a recycled
			// container no longer writes back to its old item.
			BindingOperations.ClearBinding(this, DayProperty);
			BindingOperations.ClearBinding(this, BeginTimeProperty);
			BindingOperations.ClearBinding(this, EndTimeProperty);

			_Owner = null;
			_Panel = null;
		}

		private void ApplyBinding(BindingBase b, DependencyProperty prop)
		{
			// A null binding on the owner clears any earlier binding, so a reused container does
			// not keep values from a previous item.
			if (b is not null)
				BindingOperations.SetBinding(this, prop, b);
			else
				BindingOperations.ClearBinding(this, prop);
		}

		/// <summary>
		/// Gets the total number of minutes in this period
		/// </summary>
		public double GetTotalMinutes()
		{
			// Duration makes the length positive even if the end comes before the begin.
			// Math.Floor drops partial minutes, so 1h 30m 45s gives 90.
			var period = EndTime - BeginTime;
			period = period.Duration();
			return Math.Floor(period.TotalMinutes);
		}

		/// <summary>
		/// Handles the key down event; including Delete key for this period
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// The Delete key works only while the period is prepared, meaning an owner is set.
			// Otherwise the key is left for base handling.
			if (_Owner is not null)
			{
				if (e.Key == Key.Delete)
				{
					// Delete this period of time
					e.Handled = true;
					_Owner.DeletePeriod(this);
				}
			}
			base.OnKeyDown(e);
		}

		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
		{
			base.OnMouseLeftButtonDown(e);
			// A drag starts only from one of the two template handles. A press elsewhere on the
			// period does not set _MouseDownSource, so mouse moves are ignored.
			if (ReferenceEquals(e.Source, _TopThumb) || ReferenceEquals(e.Source, _BtmThumb))
			{
				// Begin capturing the mouse for the multiple mouse up events that will happen
				CaptureMouse();
				_MouseDownPoint = e.GetPosition(this);
				_MouseDownSource = e.Source;

				// Set state
				if (ReferenceEquals(e.Source, _TopThumb))
					IsDraggingTop = true;
				else
					IsDraggingBottom = true;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			// _MouseDownSource is the marker for an active drag. It is set on a handle press and
			// cleared on release.
			if (_MouseDownSource is not null)
			{
				var positionOnThis = e.GetPosition(this);
				var positionOnPanel = e.GetPosition(_Panel);
				UpdateThumbDrag(positionOnThis, positionOnPanel);
			}
		}

		protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
		{
			base.OnMouseLeftButtonUp(e);
			// Capture is released only if a drag was started. The drag flags and stored state are
			// reset on every left button release.
			if (_MouseDownSource is not null)
				ReleaseMouseCapture();
			IsDraggingTop = false;
			IsDraggingBottom = false;
			_MouseDownPoint = null;
			_MouseDownSource = null;
		}

		private void UpdateThumbDrag(Point pos, Point pointRelativeToPanel)
		{
			// The pointer is measured against the panel, not the period, so the snapped time
			// follows the shared grid. This assumes that PreparePeriod has already set _Panel.
			var time = _Panel.GetSnappedTime(pointRelativeToPanel, WeekCalendarPeriodPanel.SnapMode.Round);

			// Top thumb
			if (ReferenceEquals(_MouseDownSource, _TopThumb) && pos.Y < ActualHeight && _Panel.IsValidInterval(time, EndTime))
			{
				BeginTime = time;
				return;
			}

			// Bottom thumb
			if (ReferenceEquals(_MouseDownSource, _BtmThumb) && pos.Y > 0.0 && _Panel.IsValidInterval(BeginTime, time))
				EndTime = time;
		}

		/// <summary>
		/// Measures the required size for this period
		/// </summary>
		protected override Size MeasureOverride(Size constraint)
		{
			// The height comes from the minutes and the minute height stored by
			// UpdateLayoutDetails. Until that is called, both stored sizes are zero, so the period
			// measures as 0 by 0.
			var Height = GetTotalMinutes() * _MinuteHeight;
			return new Size(_ColumnWidth, Height);
		}

		/// <summary>
		/// Updates the minute height and column width used when measuring
		/// </summary>
		public void UpdateLayoutDetails(double minuteHeight, double columnWidth)
		{
			_MinuteHeight = minuteHeight;
			_ColumnWidth = columnWidth;
		}

		/// <summary>
		/// Updates whether or not the period is new
		/// </summary>
		public void UpdateIsNew(bool isNew)
		{
			IsNew = isNew;
		}

		// Returns a Boolean value that indicates whether the command can be executed on the target
		private static void OnCanExecuteDelete(object sender, CanExecuteRoutedEventArgs e)
		{
			((WeekCalendarPeriod)sender).OnCanExecuteDelete(e);
		}

		// Returns a Boolean value that indicates whether the command can be executed on the target
		private void OnCanExecuteDelete(CanExecuteRoutedEventArgs e)
		{
			// A new period cannot be deleted through the command. The Delete key in OnKeyDown does
			// not check IsNew.
			e.CanExecute = !IsNew;
		}

		// Executes the command on the target
		private static void OnExecutedDelete(object sender, ExecutedRoutedEventArgs e)
		{
			((WeekCalendarPeriod)sender).OnExecutedDelete(e);
		}

		// Executes the command on the target
		private void OnExecutedDelete(ExecutedRoutedEventArgs e)
		{
			if (_Owner is not null)
			{
				_Owner.DeletePeriod(this);
			}
		}

		/// <summary>
		/// Gets whether or not the time specified is within the period of this object
		/// </summary>
		public bool IsWithin(TimeSpan time)
		{
			// Both ends are excluded here. IsWithinOrEqual below includes them.
			return (time > BeginTime) && (time < EndTime);
		}

		/// <summary>
		/// Gets whether or not the time specified is within the period of this object
		/// </summary>
		public bool IsWithinOrEqual(TimeSpan time)
		{
			return (time >= BeginTime) && (time <= EndTime);
		}
	}
}
