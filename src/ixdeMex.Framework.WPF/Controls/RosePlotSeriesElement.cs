/*
 * Draws a rose plot as stacked concentric pie slices for each segment, between the segment's
 * padded start and end angles. The outer radius comes from the segment's share of all series data,
 * and each group narrows the next slice by its share of the segment. Changes to the segment
 * collection, to AnglePadding and to visibility each trigger a redraw.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Media;

namespace ixdeMex.Framework.WPF.Controls
{
	public class RosePlotSeriesElement : SeriesElementBase<IRosePlotSeries>
	{
		#region Constructors
		public RosePlotSeriesElement(IRosePlotSeries series)
			: base(series)
		{
			CollectionChangedEventManager.AddHandler((INotifyCollectionChanged)series.Segments, OnSeriesSegmentsCollectionChanged);
			IsVisibleChanged += (s, e) => InvalidateVisual();
		}
		#endregion

		#region Event Handlers
		protected virtual void OnSeriesSegmentsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			InvalidateVisual();
		}
		protected override void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			switch (e.PropertyName)
			{
				case nameof(Series.AnglePadding):
					InvalidateVisual();
					break;
			}
			base.OnSeriesPropertyChanged(sender, e);
		}
		#endregion

		#region Rendering
		protected override void OnRender(DrawingContext drawingContext)
		{
			if (IsVisible)
			{
				var center = new Point(ActualWidth / 2, ActualHeight / 2);
				var radius = Math.Min(ActualWidth / 2, ActualHeight / 2);
				// Half the padding is trimmed from each edge, so neighbouring segments are
				// separated by the full AnglePadding. For example, a padding of 4 moves the start
				// by +2 and the end by −2.
				var padding = Series.AnglePadding / 2;
				var radiusAxis = ((IPolarAxisSeries)Series).RadialAxis;
				var angleOrigin = -90;

				foreach (var segment in (IEnumerable<IRosePlotSeriesSegment>)Series.Segments)
				{
					var startAngle = segment.StartAngle + angleOrigin + padding;
					var endAngle = segment.EndAngle + angleOrigin - padding;
					// For example, a radius of 100 and a segment holding 30 of 120 data items
					// gives an outer radius of 25.
					var innerRadius = radius * ((double)segment.Data.Count / (double)Series.Data.Count);

					// Groups run from last to first, and each slice is a full wedge from the
					// centre. Each smaller slice drawn later covers the middle of the earlier ones
					// and leaves visible rings, so the last group forms the outermost ring.
					for (int i = segment.Groups.Count - 1; i >= 0; i--)
					{
						var group = segment.Groups[i];
						var fillBrush = group.Color.ToWindowsBrush();

						var outerRadius = innerRadius;

						// Draw the pie slice
						drawingContext.DrawPieSlice(fillBrush, null, center, startAngle, endAngle, outerRadius);

						// Now shrink the inner radius to prepare for the next ring
						var innerRadiusScale = (double)group.Data.Count / (double)segment.Data.Count;
						// The shrink is a share of the current radius, not the original one. For
						// example, 25 with a group share of 0.5 leaves 12.5 for the next slice.
						innerRadius = innerRadius - (innerRadius * innerRadiusScale);
					}
				}
			}
		}
		#endregion
	}
}
