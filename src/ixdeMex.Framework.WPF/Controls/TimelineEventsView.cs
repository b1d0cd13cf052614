/*
 * Draws one icon per timeline event along a horizontal axis, tracks which icon the mouse is over,
 * and opens a popup for the clicked event. A change to Events, to that collection's contents or to
 * Icons makes UpdateEventRenderers build a list of TimelineEventRenderer values and record their
 * drawing into a cached DrawingGroup. A change of extents or size only sets a flag, and the next
 * OnRender recomputes each renderer's X from the inherited scale before drawing the cached group.
 * Hover and selection are kept twice, as the CurrentEvent/SelectedEvent properties and as hit-test
 * results holding a copy of a renderer, and OnRender draws those results as highlights on top.
 */
using ixdeMex.Framework.Core.Timeline;
using ixdeMex.Framework.WPF.Converters;
using ixdeMex.Framework.WPF.Helpers;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
	public class TimelineEventsView : TimelineViewItem
	{
		/// <summary>
		/// Set by extent or size changes; OnRender consumes it to reposition the renderers once and
		/// then clears it.
		/// </summary>
		private bool _RenderInvalidated = false;
		/// <summary>
		/// Renderer under the mouse, whose highlight OnRender draws; cleared whenever CurrentEvent
		/// becomes null.
		/// </summary>
		private TimelineEventHitTestResult _CurrentEventResult = null;
		/// <summary>
		/// Renderer of the selected event, filled by a click before SelectedEvent is set or by the
		/// date/key lookup in OnSelectedEventChanged, and cleared with SelectedEvent.
		/// </summary>
		private TimelineEventHitTestResult _SelectedEventResult = null;
		private readonly ContentPresenter _PopupContent;
		private readonly Popup _Popup;
		/// <summary>
		/// The renderers are value types, so any change to an element only sticks once it is
		/// written back by index.
		/// </summary>
		private readonly List<TimelineEventRenderer> _EventRenderers;
		/// <summary>
		/// Cached drawing of all icons; each Open call replaces its whole content.
		/// </summary>
		private readonly DrawingGroup _Drawing;

		public static readonly DependencyProperty IconsProperty = DependencyProperty.Register(
			nameof(Icons),
			typeof(IconCollection),
			typeof(TimelineEventsView),
			new FrameworkPropertyMetadata(
				null,
				(d, e) => ((TimelineEventsView)d).OnIconsChanged((IconCollection)e.OldValue, (IconCollection)e.NewValue)));

		public IconCollection Icons
		{
			get { return (IconCollection)this.GetValue(IconsProperty); }
			set { this.SetValue(IconsProperty, value); }
		}

		/// <summary>
		/// Without a previous collection the renderers are rebuilt; otherwise only the geometry of
		/// existing renderers is swapped, and only where the new collection
		/// has an icon for the key; positions and brushes stay as they were.
		/// </summary>
		private void OnIconsChanged(IconCollection oldValue, IconCollection newValue)
		{
			if (oldValue == null)
			{
				this.UpdateEventRenderers();
			}
			else
			{
				this.UpdateIcons();
			}
		}

		public static readonly DependencyProperty EventsProperty = DependencyProperty.Register(
			nameof(Events),
			typeof(IEnumerable<ITimelineEvent>),
			typeof(TimelineEventsView),
			new FrameworkPropertyMetadata(
				null,
				(d, e) => ((TimelineEventsView)d).OnEventsChanged((IEnumerable<ITimelineEvent>)e.OldValue, (IEnumerable<ITimelineEvent>)e.NewValue)));

		public IEnumerable<ITimelineEvent> Events
		{
			get { return (IEnumerable<ITimelineEvent>)this.GetValue(EventsProperty); }
			set { this.SetValue(EventsProperty, value); }
		}

		protected virtual void OnEventsChanged(IEnumerable<ITimelineEvent> oldValue, IEnumerable<ITimelineEvent> newValue)
		{
			if ((oldValue is INotifyCollectionChanged))
			{
				// CollectionChangedEventManager holds weak references, so the old collection does
				// not keep this control alive; removing the handler stops changes in that
				// collection from triggering rebuilds.
				CollectionChangedEventManager.RemoveHandler((INotifyCollectionChanged)oldValue, this.OnEventsCollectionChanged);
			}

			this.UpdateEventRenderers();

			if ((newValue is INotifyCollectionChanged))
			{
				CollectionChangedEventManager.AddHandler((INotifyCollectionChanged)newValue, this.OnEventsCollectionChanged);
			}
		}

		private void OnEventsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Any add, remove, move or reset rebuilds every renderer and clears the current and
			// selected events.
			this.UpdateEventRenderers();
		}

		public static readonly DependencyProperty CurrentEventProperty = DependencyProperty.Register(
			nameof(CurrentEvent),
			typeof(ITimelineEvent),
			typeof(TimelineEventsView),
			new FrameworkPropertyMetadata(
				null,
				FrameworkPropertyMetadataOptions.AffectsRender | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
				(d,e) => ((TimelineEventsView)d).OnCurrentEventChanged((ITimelineEvent)e.OldValue, (ITimelineEvent)e.NewValue)));

		public ITimelineEvent CurrentEvent
		{
			get { return (ITimelineEvent)this.GetValue(CurrentEventProperty); }
			set { this.SetValue(CurrentEventProperty, value); }
		}

		protected virtual void OnCurrentEventChanged(ITimelineEvent oldValue, ITimelineEvent newValue)
		{
			// Dropping the hit result stops OnRender from drawing the hover highlight;
			// AffectsRender makes that render happen.
			if (newValue == null)
			{
				_CurrentEventResult = null;
			}
		}

		public static readonly DependencyProperty SelectedEventProperty = DependencyProperty.Register(
			nameof(SelectedEvent),
			typeof(ITimelineEvent),
			typeof(TimelineEventsView),
			new FrameworkPropertyMetadata(
				null,
				FrameworkPropertyMetadataOptions.AffectsRender | FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
				(d, e) => ((TimelineEventsView)d).OnSelectedEventChanged((ITimelineEvent)e.OldValue, (ITimelineEvent)e.NewValue)));

		public ITimelineEvent SelectedEvent
		{
			get { return (ITimelineEvent)this.GetValue(SelectedEventProperty); }
			set { this.SetValue(SelectedEventProperty, value); }
		}

		/// <summary>
		/// A non-null value set without a click looks up the renderer by the event's date and key,
		/// because the popup is placed over that renderer's bounds.
		/// </summary>
		protected virtual void OnSelectedEventChanged(ITimelineEvent oldValue, ITimelineEvent newValue)
		{
			if (newValue == null)
			{
				// Closing an open popup raises Closed, and OnPopupClosed sets SelectedEvent to
				// null again, which does nothing because the value is already null.
				_Popup.IsOpen = false;
				_SelectedEventResult = null;
			}
			else
			{
				// After a click the result is already set, so the lookup is skipped.
				if (_SelectedEventResult == null)
				{
					foreach (var renderer in _EventRenderers)
					{
						if (renderer.Epoch == newValue.EventDate && Equals(renderer.Key, newValue.Key))
						{
							_SelectedEventResult = new TimelineEventHitTestResult(renderer, newValue);
							break;
						}
					}
				}

				// An event with no renderer, because its key has no icon or nothing matched,
				// leaves the popup closed.
				if (_SelectedEventResult != null)
				{
					_Popup.PlacementRectangle = _SelectedEventResult.Renderer.Bounds;
					_Popup.IsOpen = true;
				}
			}
		}

		public static readonly DependencyProperty PopupTemplateProperty = DependencyProperty.Register(
			"PopupTemplate",
			typeof(DataTemplate),
			typeof(TimelineEventsView),
			new FrameworkPropertyMetadata((PropertyChangedCallback)null));

		public DataTemplate PopupTemplate
		{
			get { return (DataTemplate)this.GetValue(PopupTemplateProperty); }
			set { this.SetValue(PopupTemplateProperty, value); }
		}

		public ITimelineEvent GetEventByDate(DateTime epoch)
		{
			// Compares exact ticks; returns null when Events is null or nothing matches, and the
			// first match when several events share the date.
			return this.Events?.Where(x => DateTime.Compare(x.EventDate, epoch) == 0).FirstOrDefault();
		}

		public TimelineEventsView()
		{
			_PopupContent = new ContentPresenter();

			var popup = new Popup();
			popup.PlacementTarget = this;
			// Placement is relative to PlacementRectangle, which OnSelectedEventChanged sets to
			// the renderer's bounds, so the popup appears to the right of that icon.
			popup.Placement = PlacementMode.Right;
			// A click outside closes the popup, and OnPopupClosed then clears the selection.
			popup.StaysOpen = false;
			popup.AllowsTransparency = true;
			popup.Child = _PopupContent;
			_Popup = popup;

			_EventRenderers = new List<TimelineEventRenderer>();
			_Drawing = new DrawingGroup();

			// The popup shows the selected event through PopupTemplate.
			_PopupContent.SetBinding(
				ContentPresenter.ContentProperty,
				new Binding(SelectedEventProperty.Name) { Source = this });

			_PopupContent.SetBinding(
				ContentPresenter.ContentTemplateProperty,
				new Binding(PopupTemplateProperty.Name) { Source = this });

			_Popup.Opened += OnPopupOpened;
			_Popup.Closed += OnPopupClosed;

			this.Cursor = Cursors.Hand;
		}

		private void OnPopupOpened(object sender, EventArgs e)
		{
		}

		private void OnPopupClosed(object sender, EventArgs e)
		{
			// Clearing the selection also drops _SelectedEventResult and with it the selection
			// highlight.
			this.SelectedEvent = null;
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);

			var mousePosition = e.GetPosition(this);
			// Recomputed on every move; when no renderer is hit, CurrentEvent becomes null.
			_CurrentEventResult = this.HitTest(mousePosition);
			this.CurrentEvent = _CurrentEventResult?.TimelineEvent;
		}

		protected override void OnMouseLeave(MouseEventArgs e)
		{
			base.OnMouseLeave(e);
			// Clearing CurrentEvent also clears the hover result, which removes the highlight.
			this.CurrentEvent = null;
		}

		protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
		{
			base.OnMouseLeftButtonUp(e);

			var mousePosition = e.GetPosition(this);
			// A miss stores null, so the selection highlight goes away; only a hit sets
			// SelectedEvent and marks the event handled, so clicks on empty space keep bubbling.
			_SelectedEventResult = this.HitTest(mousePosition);

			if (_SelectedEventResult != null)
			{
				this.SelectedEvent = _SelectedEventResult.TimelineEvent;
				e.Handled = true;
			}
		}

		protected override void OnCurrentExtentsUpdated(object sender, EventArgs e)
		{
			base.OnCurrentExtentsUpdated(sender, e);
			// Positions are only flagged here; InvalidateVisual makes OnRender run so
			// RenderInternal recomputes X from the new extents.
			this.UpdateItemPositions();
			this.InvalidateVisual();
		}

		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			// The new ActualHeight is picked up by RenderInternal on the next render.
			this.UpdateItemPositions();
			base.OnRenderSizeChanged(sizeInfo);
		}

		private void UpdateItemPositions()
		{
			_RenderInvalidated = true;
		}

		private TimelineEventHitTestResult HitTest(Point point)
		{
			// Where icons overlap, the first renderer in list order whose bounds contain the point
			// wins.
			foreach (var renderer in _EventRenderers)
			{
				if (renderer.HitTest(point))
				{
					// The event is looked up by date only, so with several events at the same date
					// the first in Events is returned, whatever the renderer's key.
					var timelineEvent = this.GetEventByDate(renderer.Epoch);
					return new TimelineEventHitTestResult(renderer, timelineEvent);
				}
			}

			return null;
		}

		protected override void OnRender(DrawingContext drawingContext)
		{
			base.OnRender(drawingContext);

			if (_RenderInvalidated)
			{
				this.RenderInternal();
				_RenderInvalidated = false;
			}

			// The cached icons are drawn first, so the hover and selection highlights paint over
			// them.
			drawingContext.DrawDrawing(_Drawing);

			_CurrentEventResult?.Renderer.RenderSelected(drawingContext);
			_SelectedEventResult?.Renderer.RenderSelected(drawingContext);
		}

		private void UpdateEventRenderers()
		{
			// Clearing both first removes hit results that point at renderers about to be
			// discarded, and closes the popup.
			this.CurrentEvent = null;
			this.SelectedEvent = null;
			_EventRenderers.Clear();

			if (this.Events != null)
			{
				// Opening the group discards its old content, so when Icons is null the drawing
				// ends up empty.
				using (var context = _Drawing.Open())
				{
					if (this.Icons != null)
					{
						var scale = this.GetScale();
						// Half the height becomes the top edge of each icon box, since Bounds
						// starts at Center.Y.
						var height = this.ActualHeight / 2.0;

						foreach (var timelineEvent in this.Events)
						{
							var epoch = this.GetScaledValue(timelineEvent.EventDate, scale);
							var icon = this.Icons.GetByKey(timelineEvent.Key);

							// Events whose key has no icon get no renderer, so they are neither
							// drawn nor hit-testable.
							if (icon != null)
							{
								var renderer = new TimelineEventRenderer(
									timelineEvent.Key,
									timelineEvent.EventDate,
									icon.Size,
									new Point(epoch, height),
									icon.TransformedGeometry,
									icon.Fill);

								_EventRenderers.Add(renderer);
								renderer.Render(context);
							}
						}
					}
				}

				this.InvalidateVisual();
			}
			else
			{
				// Without events the group is never opened, so the old drawing has to be cleared
				// explicitly.
				_Drawing.Children.Clear();
				this.InvalidateVisual();
			}
		}

		private void RenderInternal()
		{
			using (var context = _Drawing.Open())
			{
				var scale = this.GetScale();
				var height = this.ActualHeight / 2.0;

				for (int i = 0; i < _EventRenderers.Count; i++)
				{
					var renderer = _EventRenderers[i];
					var epoch = this.GetScaledValue(renderer.Epoch, scale);
					// The Center setter recomputes Bounds, so hit testing follows the new
					// position.
					renderer.Center = new Point(epoch, height);
					renderer.Render(context);
					// The loop variable is a copy of the struct; writing it back is what keeps the
					// new center in the list.
					_EventRenderers[i] = renderer;
				}
			}
		}

		private void UpdateIcons()
		{
			using (var context = _Drawing.Open())
			{
				if (this.Icons != null)
				{
					for (int i = 0; i < _EventRenderers.Count; i++)
					{
						var renderer = _EventRenderers[i];
						var icon = this.Icons.GetByKey(renderer.Key);
						if (icon != null)
						{
							renderer.Geometry = icon.TransformedGeometry;
						}
						// Renderers without a new icon are still redrawn, because Open has cleared
						// the group.
						renderer.Render(context);
						_EventRenderers[i] = renderer;
					}
				}
			}
		}
	}

	/// <summary>
	/// Holds one event's key, date, icon size, position and appearance, and draws it; Bounds is
	/// derived from Center and Size and kept in step by the Center setter.
	/// </summary>
	public struct TimelineEventRenderer
	{
		private object _Key;
		private DateTime _Epoch;
		private Point _Center;
		private Size _Size;
		private Rect _Bounds;
		private Geometry _Geometry;
		private Brush _Brush;

		public TimelineEventRenderer(object key, DateTime epoch, Size size, Point center, Geometry geometry, Brush brush)
		{
			// Every field must be assigned before the property setters below can be used on this
			// struct; _Size is set before Center because the Center setter computes Bounds from
			// it.
			_Key = null;
			_Epoch = DateTime.MinValue;
			_Center = new Point();
			_Size = new Size();
			_Bounds = new Rect();
			_Geometry = null;
			_Brush = null;

			_Key = key;
			_Epoch = epoch;
			_Size = size;
			this.Center = center;
			this.Geometry = geometry;
			this.Brush = brush;
		}

		public object Key { get { return _Key; } }
		public DateTime Epoch { get { return _Epoch; } }

		public Point Center
		{
			get { return _Center; }
			set { _Center = value; this.UpdateBounds(); }
		}

		public Size Size { get { return _Size; } }

		public Rect Bounds { get { return _Bounds; } }

		public Geometry Geometry
		{
			get { return _Geometry; }
			set { _Geometry = value; }
		}

		public Brush Brush
		{
			get { return _Brush; }
			set { _Brush = value; }
		}

		/// <summary>
		/// Without geometry or brush, every Render method draws nothing.
		/// </summary>
		public bool CanRender { get { return this.Geometry != null && this.Brush != null; } }

		private void UpdateBounds()
		{
			var dx = this.Size.Width / 2;
			// The box is centred horizontally on Center.X but its top is at Center.Y; size 16x16
			// and center (100, 20) give the rect (92, 20, 16, 16).
			_Bounds = new Rect(this.Center.X - dx, this.Center.Y, this.Size.Width, this.Size.Height);
		}

		public bool HitTest(Point point)
		{
			return this.Bounds.Contains(point);
		}

		public void Render(DrawingContext drawingContext)
		{
			if (this.CanRender)
			{
				// The transparent fill makes the whole box, not just the geometry, hit-testable by
				// WPF, so mouse events reach the control there.
				drawingContext.DrawRectangle(Brushes.Transparent, null, this.Bounds);
				// Moves the geometry's origin to the box's top-left corner.
				drawingContext.PushTransform(new TranslateTransform(this.Bounds.X, this.Center.Y));
				drawingContext.DrawGeometry(this.Brush, null, this.Geometry);
				drawingContext.Pop();
			}
		}

		public void RenderHover(DrawingContext drawingContext)
		{
			if (this.CanRender)
			{
				var dx = this.Size.Width / 2;
				var dy = this.Size.Height / 2;

				// Off-white disc centred on the box, with each radius 4 units larger than half the
				// box's size.
				drawingContext.DrawEllipse(Styles.Brushes.OffWhiteBrush, null, new Point(this.Center.X, this.Center.Y + dy), dx + 4, dy + 4);
				drawingContext.PushTransform(new TranslateTransform(this.Bounds.X, this.Center.Y));
				drawingContext.DrawGeometry(this.Brush, null, this.Geometry);
				drawingContext.Pop();
			}
		}

		public void RenderSelected(DrawingContext drawingContext)
		{
			if (this.CanRender)
			{
				// Cloning keeps the opacity change off the shared icon brush and gives a
				// modifiable copy even if that brush is frozen.
				var brush = this.Brush.Clone();
				brush.Opacity = 0.2;

				var dx = this.Size.Width / 2;
				var dy = this.Size.Height / 2;

				// With the 16x16 example, the halo is centred at (100, 28) with radii 12.
				drawingContext.DrawEllipse(brush, null, new Point(this.Center.X, this.Center.Y + dy), dx + 4, dy + 4);
				drawingContext.PushTransform(new TranslateTransform(this.Bounds.X, this.Center.Y));
				drawingContext.DrawGeometry(this.Brush, null, this.Geometry);
				drawingContext.Pop();
			}
		}
	}
}
