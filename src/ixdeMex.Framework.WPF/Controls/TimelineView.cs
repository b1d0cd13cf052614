/*
 * An ItemsControl that holds a timeline's rows as TimelineViewItem containers and shares one
 * displayed date range among them. CurrentExtents is a two-way bindable DateTimeRange, and each
 * change to it is announced through CurrentExtentsUpdated. Each container is given this view in
 * PrepareContainer and released again in ClearContainer.
 */
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.WPF.Converters;
using System;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
	public class TimelineView : ItemsControl
	{
		public delegate void CurrentExtentsUpdatedEventHandler(object sender, EventArgs e);
		/// <summary>
		/// Backing delegate for the event's custom accessors; it is null while nothing is
		/// subscribed.
		/// </summary>
		private CurrentExtentsUpdatedEventHandler CurrentExtentsUpdatedEvent;

		public static readonly DependencyProperty CurrentExtentsProperty =
			DependencyProperty.Register(
				nameof(CurrentExtents),
				typeof(DateTimeRange),
				typeof(TimelineView),
				new FrameworkPropertyMetadata(
					DateTimeRange.Empty,
					FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
					(d,e) => ((TimelineView)d).OnCurrentExtentsChanged((DateTimeRange)e.OldValue, (DateTimeRange)e.NewValue)));

		public DateTimeRange CurrentExtents
		{
			get { return (DateTimeRange)this.GetValue(CurrentExtentsProperty); }
			set { this.SetValue(CurrentExtentsProperty, value); }
		}

		private void OnCurrentExtentsChanged(DateTimeRange oldValue, DateTimeRange newValue)
		{
			// WPF calls this only when the value differs from the old one, so subscribers are
			// notified once per new range.
			this.CurrentExtentsUpdatedEvent?.Invoke(this, EventArgs.Empty);
		}

		public event CurrentExtentsUpdatedEventHandler CurrentExtentsUpdated
		{
			add { this.CurrentExtentsUpdatedEvent += value; }
			remove { this.CurrentExtentsUpdatedEvent -= value; }
		}

		static TimelineView()
		{
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(
				typeof(TimelineView), 
				new FrameworkPropertyMetadata(typeof(TimelineView)));

			// Registers DateTimeRangeTypeConverter for DateTimeRange through the helper; a static
			// constructor runs only once per type.
			TypeConverterInitializer.Register<DateTimeRange, DateTimeRangeTypeConverter>();
		}

		public TimelineView()
			: base()
		{
		}

		protected override bool IsItemItsOwnContainerOverride(object item)
		{
			// Items that already are TimelineViewItem, such as TimelineEventsView, serve as their
			// own containers, and other items get a plain TimelineViewItem.
			return item is TimelineViewItem;
		}

		protected override DependencyObject GetContainerForItemOverride()
		{
			return new TimelineViewItem();
		}

		protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
		{
			base.PrepareContainerForItemOverride(element, item);

			var container = element as TimelineViewItem;
			if (element is TimelineViewItem)
			{
				// Hands this view to the container; the matching ClearContainer call below runs
				// when the item leaves.
				container.PrepareContainer(this);
			}
		}

		protected override void ClearContainerForItemOverride(DependencyObject element, object item)
		{
			base.ClearContainerForItemOverride(element, item);

			var container = element as TimelineViewItem;
			if (element is TimelineViewItem)
			{
				container.ClearContainer();
			}
		}
	}
}
