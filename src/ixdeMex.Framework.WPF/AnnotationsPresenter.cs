/*
 * Draws a chart's annotations onto an element kept above its siblings. Annotations are rendered
 * into a retained DrawingGroup whenever the bound sequence is replaced, a collection-changed event
 * arrives, or the axis current extents change. A size change only marks the drawing stale, and the
 * next OnRender redraws it at the new size before drawing the group.
 */
using ixdeMex.Framework.Core.Charting;using System.Collections.Generic;using System.Collections.Specialized;using System.Windows;using System.Windows.Controls;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	public class AnnotationsPresenter : FrameworkElement, IAxisUpdated
	{
		public static readonly DependencyProperty AnnotationsProperty = DependencyProperty.Register(nameof(Annotations), typeof(System.Collections.Generic.IEnumerable<IAnnotation>), typeof(AnnotationsPresenter),
			new FrameworkPropertyMetadata(null, (d, e) => ((AnnotationsPresenter)d).OnAnnotationsChanged((System.Collections.Generic.IEnumerable<IAnnotation>)e.OldValue, (System.Collections.Generic.IEnumerable<IAnnotation>)e.NewValue)));


		private readonly DrawingGroup _RenderedSelections;
		
		private readonly IAnnotationsRenderManager _RenderManager;
		private bool _RequiresRender;
		
		public AnnotationsPresenter() : base()
		{
			_RenderedSelections = new DrawingGroup();
			_RenderManager = new CachingAnnotationsRenderManager();
			ClipToBounds = true;
			// A Z-index of 100 places the annotations over any panel children with a lower index.
			SetValue(Panel.ZIndexProperty, 100);
		}


		public IEnumerable<IAnnotation> Annotations
		{
			get
			{
				return (IEnumerable<IAnnotation>)GetValue(AnnotationsProperty);
			}
			set
			{
				SetValue(AnnotationsProperty, value);
			}
		}

		private void OnAnnotationsChanged(IEnumerable<IAnnotation> oldValue, IEnumerable<IAnnotation> newValue)
		{
			if (oldValue is INotifyCollectionChanged oldColl)
			{
				// The weak-event manager keeps the collection from holding the presenter alive,
				// and detaching the old one stops a replaced collection from triggering redraws.
				CollectionChangedEventManager.RemoveHandler(oldColl, OnAnnotationsCollectionChanged);
			}
			UpdateAnnotations();
			if (newValue is INotifyCollectionChanged newColl)
			{
				CollectionChangedEventManager.AddHandler(newColl, OnAnnotationsCollectionChanged);
			}
		}
		private void OnAnnotationsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			UpdateAnnotations();
		}

		private void UpdateAnnotations()
		{
			// Opening the group replaces its previous content, so each call redraws every
			// annotation from scratch at the current actual size.
			using (DrawingContext context = _RenderedSelections.Open())
			{
				_RenderManager.Render(context, new Size(ActualWidth, ActualHeight), Annotations);
			}
			_RequiresRender = false;
		}
		
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			base.OnRenderSizeChanged(sizeInfo);
			_RequiresRender = true;
		}
		protected override void OnRender(DrawingContext drawingContext)
		{
			base.OnRender(drawingContext);
			if (_RequiresRender)
			{
				UpdateAnnotations();
			}
			drawingContext.DrawDrawing(_RenderedSelections);
		}

		public void OnAxisUpdated(object sender, AxisUpdatedRoutedEventArgs e)
        {
			if (e.Action == AxisAction.CurrentExtents)
            {
				UpdateAnnotations();
			}
        }
	}
}
