/*
 * Draws a scatter series as filled circular markers whose colors run along a gradient in point
 * order, plus a crosshair through the selected point. When the render size changes,
 * InvalidatePoints maps the series' data points into viewport pixels and caches them in
 * _ScaledDataPoints. It then requests a redraw, and both OnRender and HitTestPointAsync read only
 * that cache. The SerialDisposable holds the cancellation of the latest scaling run, so a new run
 * cancels the one before it. A change of the series' Color recomputes the two gradient endpoint
 * colors.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Threading.Tasks;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Reactive.Disposables;
using ixdeMex.Framework.WPF.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Controls.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
	public class ScatterSeriesElement : DataPointSeriesElementBase
	{
		static ScatterSeriesElement()
		{
			DefaultStyleKeyProperty.OverrideMetadata(typeof(ScatterSeriesElement), new FrameworkPropertyMetadata(typeof(ScatterSeriesElement)));
		}

		public ScatterSeriesElement(IScatterSeries series) : base(series)
		{
			_InvalidateDisposable = new SerialDisposable();
			// Sets _StartColor and _EndColor now, so a render before any Color change already has
			// its gradient and crosshair colors.
			UpdateColor();
		}

		protected IScatterSeries ScatterSeries => (IScatterSeries)Series;

		protected override void OnRender(DrawingContext drawingContext)
		{
			var series = ScatterSeries;
			if (series != null)
			{
				// Hover line, when a SelectedPoint is set
				if (SelectedPoint != null)
				{
					// The crosshair uses the end color and spans the full render width and height
					// through SelectedPoint's own X and Y.
					var brush = new SolidColorBrush(_EndColor);
					var pen = new Pen(brush, 1);
					var X = SelectedPoint.X;
					var Y = SelectedPoint.Y;
					drawingContext.DrawLine(pen, new Point(X, 0), new Point(X, RenderSize.Height));
					drawingContext.DrawLine(pen, new Point(0, Y), new Point(RenderSize.Width, Y));
				}
				// Make sure we have valid scaled points
				var _ScaledDataPoints = this._ScaledDataPoints;
				// The crosshair above is still drawn when this returns early, so a selection stays
				// visible without markers.
				if (_ScaledDataPoints == null || _ScaledDataPoints.Count < 1 || series.Marker == MarkerType.None || series.MarkerSize <= 0)
				{
					return;
				}
				// DrawEllipse takes radii, so halving MarkerSize gives markers a diameter of
				// MarkerSize; for example, MarkerSize 8 gives radius 4, and the first and last
				// points get radius 8.
				double markerSize = series.MarkerSize / 2d;
				int lastIndex = _ScaledDataPoints.Count - 1;
				for (int i = 0, loopTo = lastIndex; i <= loopTo; i++)
				{
					var scaledPoint = _ScaledDataPoints[i];
					// With a single point, both the position and the range passed here are 0, and
					// that point counts as first and last; the isFirst branch wins, so it gets the
					// arrow.
					var color = ColorHelper.ColorFromGradientPosition(_StartColor, _EndColor, i, _ScaledDataPoints.Count - 1);
					var brush = new SolidColorBrush(color);
					double size = markerSize;
					bool isFirst = i == 0;
					bool isLast = i == _ScaledDataPoints.Count - 1;
					bool isSelected = IsSelectedPoint(scaledPoint);
					bool isCurrent = IsCurrentPoint(scaledPoint);
					if (isFirst || isLast)
					{
						size = size + 4;
					}
					// Selection takes precedence over the current point: a half-opacity ring 4
					// pixels outside the marker, versus a filled 0.4-opacity halo of the same
					// radius.
					if (isSelected)
					{
						double outlineSize = size + 4;
						drawingContext.DrawEllipse(null, new Pen(new SolidColorBrush(color) { Opacity = 0.5 }, 2), new Point(scaledPoint.X, scaledPoint.Y), outlineSize, outlineSize);
					}
					else if (isCurrent)
					{
						double outlineSize = size + 4;
						drawingContext.DrawEllipse(new SolidColorBrush(color) { Opacity = 0.4 }, null, new Point(scaledPoint.X, scaledPoint.Y), outlineSize, outlineSize);
					}
					if (isFirst) // Start marker as an arrow
					{
						// A white triangle pointing right is drawn inside the disc; for example,
						// size 8 gives a base size of 3.5, with the back edge at X-2.5 and the tip
						// at X+3.5.
						double markerBaseSize = (size - 1) / 2;
						Point[] points = new Point[3];
						points[0] = new Point(scaledPoint.X - markerBaseSize + 1, scaledPoint.Y + markerBaseSize);
						points[1] = new Point(scaledPoint.X + markerBaseSize, scaledPoint.Y);
						points[2] = new Point(scaledPoint.X - markerBaseSize + 1, scaledPoint.Y - markerBaseSize);
						drawingContext.DrawEllipse(brush, null, new Point(scaledPoint.X, scaledPoint.Y), size, size);
						drawingContext.DrawGeometry(Brushes.White, null, points);
					}
					else if (isLast) // End point as a square
					{
						// A white square of side size-2 is centred on the point; for example, size
						// 8 gives a 6x6 square from X-3 to X+3.
						double markerBaseSize = size - 2;
						double halfBaseSize = markerBaseSize / 2;
						drawingContext.DrawEllipse(brush, null, new Point(scaledPoint.X, scaledPoint.Y), size, size);
						drawingContext.DrawRectangle(Brushes.White, null, new Rect(scaledPoint.X - halfBaseSize, scaledPoint.Y - halfBaseSize, markerBaseSize, markerBaseSize));
					}
					else
					{
						drawingContext.DrawEllipse(brush, null, new Point(scaledPoint.X, scaledPoint.Y), size, size);
					}
				}
			}
		}

		private SerialDisposable _InvalidateDisposable;

		private Color _StartColor;

		private Color _EndColor;

		protected override void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Only "Color" is handled, and a null property name becomes "", which matches nothing.
			switch (e.PropertyName ?? "")
			{
				case "Color":
					{
						UpdateColor();
						InvalidateVisual();
						break;
					}
			}
		}

		private void UpdateColor()
		{
			_StartColor = ColorHelper.FromHex(Series?.Color);
			_EndColor = ColorHelper.ChangeColorBrightness(_StartColor, 0.5f);
		}

		protected override void OnRenderSizeChanged(SizeChangedInfo info)
		{
			InvalidatePoints();
		}

		/// <summary>
		/// Assigning to the SerialDisposable disposes the previous CancellationDisposable, which
		/// cancels its token. A stale run then sees the cancellation after its await and leaves the
		/// cache alone. When the points are missing or the context is invalid, the old cache is
		/// kept but a redraw is still requested.
		/// </summary>
		protected override async void InvalidatePoints()
		{
			// Cancel previous rendering to be just be safe
			var cancelToken = new CancellationToken();
			var disposable = new CancellationDisposable();
			cancelToken = disposable.Token;
			_InvalidateDisposable.Disposable = disposable;
			// Start caching
			var dataSeries = DataPointSeries;
			var currentPoints = dataSeries?.Points;
			var context = GetContext();
			if (currentPoints != null && context.IsValid)
			{
				var scaledDataPoints = await GetScaledValuesAsync(currentPoints, context, cancelToken);
				if (cancelToken.IsCancellationRequested)
				{
					return;
				}

				// This can store null when the background path failed, and OnRender then draws no
				// markers.
				_ScaledDataPoints = scaledDataPoints;
			}
			InvalidateVisual();
			disposable.Dispose();
		}

		private async Task<List<ScaledDataPoint>> GetScaledValuesAsync(IReadOnlyCollection<DataPoint> points, DataPointSeriesContext context, CancellationToken cancelToken)
		{
			// Above 1000 points, a snapshot array is scaled on the thread pool, and any
			// cancellation or error yields null. Smaller collections are scaled synchronously on
			// the caller's thread.
			if (points.Count > 1000)
			{
				try
				{
					var snapshot = points.ToArray();
					return await Task.Run(() => GetScaledValues(snapshot, context, cancelToken), cancelToken);
				}
				catch (TaskCanceledException)
				{
				}
				catch (Exception)
				{
				}
				return null;
			}
			else
			{
				return GetScaledValues(points, context, cancelToken);
			}
		}

		// Returns the scaled data points
		private List<ScaledDataPoint> GetScaledValues(IReadOnlyCollection<DataPoint> currentPoints, DataPointSeriesContext context, CancellationToken cancelToken)
		{
			var scaledDataPoints = new List<ScaledDataPoint>();
			var scaledPoints = new List<Point>();
			var lastScaledPoint = default(Point);
			int index = 0;
			foreach (var point in currentPoints)
			{
				double X = context.XRange.GetScaledValue(point.X, context.XScale, context.IsInvertedX);
				double Y = context.YRange.GetScaledValue(point.Y, context.YScale, context.IsInvertedY);
				// Assume we get a 0,0 point at top left, so we need to transform it
				Y = context.ViewportHeight - Y;
				scaledDataPoints.Add(new ScaledDataPoint(X, Y, point));
				var scaledPoint = new Point(Math.Round(X), Math.Round(Y));
				if (index != 0 && scaledPoint != lastScaledPoint)
				{
					scaledPoints.Add(scaledPoint);
				}
				lastScaledPoint = scaledPoint;
				index += 1;
				// Check if we have to cancel
				if (cancelToken.IsCancellationRequested)
				{
					// Cancellation mid-loop returns null rather than a partial list.
					return null;
				}
			}
			// Return the results
			return scaledDataPoints;
		}

		/// <summary>
		/// The list is replaced whole and never mutated, so readers that copy the reference into a
		/// local work on a consistent list.
		/// </summary>
		private List<ScaledDataPoint> _ScaledDataPoints;

		/// <summary>
		/// The first cached point inside an inclusive 5-pixel box on each axis is returned, or
		/// default when none matches or cancellation is requested. For example, a screen point at
		/// (100,100) matches a scaled point at (104,96).
		/// </summary>
		protected override async Task<SeriesPoint> HitTestPointAsync(Point screenPoint, CancellationToken cancelToken)
		{
			// Make sure we have cached ScaledDataPoints
			var dataPoints = _ScaledDataPoints;
			var point = default(SeriesPoint);
			if (dataPoints != null && dataPoints.Count > 0)
			{
				// Awaiting a completed task continues synchronously, so the whole search runs on
				// the caller's thread.
				await Task.CompletedTask;
				// Start iterating
				const int hitTestSize = 5;
				foreach (var scaledPoint in dataPoints)
				{
					// When cancel was requested
					if (cancelToken.IsCancellationRequested)
					{
						return default;
					}
					if (scaledPoint.X >= screenPoint.X - hitTestSize && scaledPoint.X <= screenPoint.X + hitTestSize && scaledPoint.Y >= screenPoint.Y - hitTestSize && scaledPoint.Y <= screenPoint.Y + hitTestSize)
					{
						point = new SeriesPoint(scaledPoint);
						break;
					}
				}
			}
			return point;
		}
	}
}
