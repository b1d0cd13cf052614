/*
 * Draws one line series on a WPF chart by scaling its data points into viewport pixels, caching
 * them as a list of scaled points plus a line geometry, and painting them with a brush made from
 * the series color. InvalidatePoints recomputes these caches on size changes and whenever else it
 * is called, cancelling any earlier run through a SerialDisposable, then requests a redraw.
 * OnRender draws from the cached fields: crosshair lines for a selected point, the line, then
 * markers through a MarkerRenderer context. HitTestPointAsync scans the same cached points. Series
 * changes to thickness, marker, marker size or color only trigger a redraw, and color also
 * replaces the brush.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reactive.Disposables;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Media;

namespace ixdeMex.Framework.WPF.Controls
{
   public class LineSeriesElement : DataPointSeriesElementBase
   {
      private static readonly DependencyProperty MarkerRendererProperty = DependencyProperty.Register(nameof(MarkerRenderer), typeof(IMarkerRenderer), typeof(LineSeriesElement), new FrameworkPropertyMetadata(null));
      /// <summary>
      /// Read-only dependency property: only this class can set it, through the key, while
      /// BrushProperty exposes it for reading and binding.
      /// </summary>
      private static readonly DependencyPropertyKey BrushPropertyKey = DependencyProperty.RegisterReadOnly(nameof(Brush), typeof(Brush), typeof(LineSeriesElement), new FrameworkPropertyMetadata(null));
      public static readonly DependencyProperty BrushProperty = BrushPropertyKey.DependencyProperty;

      /// <summary>
      /// Holds the cancellation for the latest InvalidatePoints run; assigning a new disposable
      /// disposes the previous one, which cancels that run.
      /// </summary>
      private readonly SerialDisposable _InvalidateDisposable;
      /// <summary>
      /// Replaced together with _ScaledDataPoints after each completed scaling run, and read by
      /// OnRender and hit testing.
      /// </summary>
      private Geometry _LineGeometry;
      private IEnumerable<ScaledDataPoint> _ScaledDataPoints;



      static LineSeriesElement()
      {
         // Makes WPF look up the default style keyed by this type, not by the base type.
         FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(LineSeriesElement), new FrameworkPropertyMetadata(typeof(LineSeriesElement)));
      }



      public LineSeriesElement(ILineSeries series) : base(series)
      {
         _InvalidateDisposable = new SerialDisposable();
         this.Brush = BrushUtility.BrushFromColor(series.Color);
      }



      protected ILineSeries LineSeries => (ILineSeries)this.Series;



      public IMarkerRenderer MarkerRenderer
      {
         get => (IMarkerRenderer)this.GetValue(MarkerRendererProperty);
         set => this.SetValue(MarkerRendererProperty, value);
      }
      public Brush Brush
      {
         get => (Brush)this.GetValue(BrushProperty);
         private set => this.SetValue(BrushPropertyKey, value);
      }



      protected override void OnSeriesPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
      {
         switch (e.PropertyName)
         {
            case "Thickness":
            case "Marker":
            case "MarkerSize":
            case "Color":
               {
                  if (e.PropertyName == "Color") Brush = BrushUtility.BrushFromColor(Series?.Color);
                  InvalidateVisual();
                  break;
               }
         }
      }
      protected override void OnRender(DrawingContext drawingContext)
      {
         var lineSeries = this.LineSeries;

         // Without a brush or a series nothing is drawn at all.
         if (this.Brush is object && lineSeries is object)
         {
            // Crosshair: two 1-pixel lines through the selected point, spanning the full render
            // width and height.
            if (this.SelectedPoint is object)
            {
               var pen = new Pen(this.Brush, 1);
               drawingContext.DrawLine(pen, new Point(this.SelectedPoint.X, 0), new Point(this.SelectedPoint.X, this.RenderSize.Height));
               drawingContext.DrawLine(pen, new Point(0, this.SelectedPoint.Y), new Point(this.RenderSize.Width, this.SelectedPoint.Y));
            }

            // Each cached field is read once into a local, so the checks and the drawing below use
            // the same values.
            var lineGeometry = this._LineGeometry;
            var scaledValues = this._ScaledDataPoints;

            // A thickness of 0 or less hides the line but still allows markers.
            if (lineGeometry is object && lineSeries.Thickness > 0)
            {
               var pen = new Pen(this.Brush, lineSeries.Thickness);
               pen.Freeze();
               drawingContext.DrawGeometry(null, pen, lineGeometry);
            }
            if (scaledValues is object && scaledValues.Count() >= 1 && lineSeries.Marker != MarkerType.None && lineSeries.MarkerSize > 0 && this.MarkerRenderer is object)
            {
               using (var context = this.MarkerRenderer.CreateContext(drawingContext, lineSeries.Marker, lineSeries.MarkerSize, this.Brush))
               {
                  foreach (var scaledValue in scaledValues) context.Render(scaledValue.X, scaledValue.Y, scaledValue.UnscaledPoint.Data, MarkerRenderStyle.Normal);
                  // Hover takes precedence over selection, and the highlighted marker is drawn
                  // after the normal ones so it appears on top.
                  if (this.CurrentPoint is object) context.Render(this.CurrentPoint.X, this.CurrentPoint.Y, this.CurrentPoint.TargetPoint.UnscaledPoint.Data, MarkerRenderStyle.Hover);
                  else if (this.SelectedPoint is object) context.Render(this.SelectedPoint.X, this.SelectedPoint.Y, this.SelectedPoint.TargetPoint.UnscaledPoint.Data, MarkerRenderStyle.Selected);
               }
            }
         }
      }

      protected override async Task<SeriesPoint> HitTestPointAsync(Point screenPoint, CancellationToken cancelToken)
      {
         // The hit region is a square, not a circle; for a screen point (100,50), a point at
         // (104,46) matches but (106,50) does not. The first match in series order wins.
         int hitTestRadius = 5;
         var scaledValues = _ScaledDataPoints;
         SeriesPoint result = null;

         if (scaledValues is object && scaledValues.Count() > 0)
         {
            // Awaiting an already completed task continues synchronously, so the scan runs on the
            // calling thread.
            await Task.CompletedTask.ConfigureAwait(true);
            foreach (var point in scaledValues)
            {
               // Cancellation ends the scan with no hit rather than throwing.
               if (cancelToken.IsCancellationRequested) return null;
               if (point.X >= screenPoint.X - hitTestRadius && point.X <= screenPoint.X + hitTestRadius && point.Y >= screenPoint.Y - hitTestRadius && point.Y <= screenPoint.Y + hitTestRadius)
               {
                  result = new SeriesPoint(point);
                  break;
               }
            }
         }
         return result;

      }

      protected override void OnRenderSizeChanged(SizeChangedInfo info)
      {
         base.OnRenderSizeChanged(info);
         this.InvalidatePoints();
      }
      protected async override void InvalidatePoints()
      {
         // Each call gets its own cancellation; storing it at the next line cancels any run still
         // in progress.
         var cancelDispose = new CancellationDisposable();
         var cancelToken = cancelDispose.Token;
         _InvalidateDisposable.Disposable = cancelDispose;

         var points = base.DataPointSeries?.Points;
         var context = this.GetContext();

         // When there are no points or the context is invalid, the old caches stay and only a
         // redraw is requested.
         if (points is object && context.IsValid)
         {
            var values = await GetScaledValuesAsync(points, context, cancelToken);
            // A newer call has cancelled this one, so its results are dropped instead of
            // overwriting newer geometry.
            if (cancelToken.IsCancellationRequested) return;
            // If scaling failed, the default tuple sets both caches to null and nothing is drawn.
            _LineGeometry = values.scaledLineGeometry;
            _ScaledDataPoints = values.scaledDataPoints;
         }
         this.InvalidateVisual();
         cancelDispose.Dispose();
      }
      private Task<(List<ScaledDataPoint> scaledDataPoints, Geometry scaledLineGeometry)> GetScaledValuesAsync(IReadOnlyCollection<DataPoint> points, DataPointSeriesContext context, CancellationToken cancelToken)
      {
         async Task<(List<ScaledDataPoint> scaledDataPoints, Geometry scaledLineGeometry)> run()
         {
            try
            {
               // Above 1000 points, the points are copied with ToArray and scaled on the thread
               // pool, so the UI thread is not blocked; smaller sets are scaled inline.
               var largeData = points.Count > 1000;
               if (largeData)
               {
                  var snapshot = points.ToArray();
                  // ConfigureAwait(true) resumes on the captured context, so the caller assigns
                  // the fields on the UI thread.
                  return await Task.Run(() => GetScaledValues(snapshot, context, cancelToken), cancelToken).ConfigureAwait(true);
               }
               else return GetScaledValues(points, context, cancelToken);
            }
            catch (TaskCanceledException) { }
            catch (Exception) { }
            // Any exception, cancellation included, yields a tuple whose list and geometry are
            // both null.
            return default;
         }
         return run();
      }

      private (List<ScaledDataPoint> scaledDataPoints, Geometry scaledLineGeometry) GetScaledValues(IReadOnlyCollection<DataPoint> currentPoints, DataPointSeriesContext context, CancellationToken cancelToken)
      {
         var scaledValues = new List<ScaledDataPoint>();
         var points = new List<Point>();
         var i = 0;
         var firstPoint = default(Point);
         var lastPoint = default(Point);
         foreach (DataPoint dataPoint in currentPoints)
         {
            var scaledX = context.XRange.GetScaledValue(dataPoint.X, context.XScale, context.IsInvertedX);
            // Screen Y grows downward, so the scaled value is subtracted from the viewport height;
            // with height 200, a scaled Y of 50 becomes 150.
            var scaledY = context.ViewportHeight - context.YRange.GetScaledValue(dataPoint.Y, context.YScale, context.IsInvertedY);

            scaledValues.Add(new ScaledDataPoint(scaledX, scaledY, dataPoint));
            // Only the geometry uses whole pixels, and a point equal to the previous rounded point
            // is skipped; (10.4,20.2) then (10.1,19.8) both give (10,20), so the second is left
            // out. The scaled list keeps every point unrounded.
            var pt = new Point(Math.Round(scaledX), Math.Round(scaledY));
            // The first point only starts the figure and is not added to the segment list.
            if (i == 0) firstPoint = pt;
            else if (pt != lastPoint) points.Add(pt);
            lastPoint = pt;
            i++;
            if (cancelToken.IsCancellationRequested) return default;
         }
         // With no input points, the figure starts at (0,0) with an empty segment list.
         var lineGeometry = GeometryUtility.CreateLineGeometry(firstPoint, points);

         return (scaledValues, lineGeometry);
      }
   }
}
