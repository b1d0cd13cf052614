/*
 * Draws a data series as vertical bars, one per data point, each running from the point to the
 * scaled y of zero, plus a dot at the current point. When the points change, InvalidatePoints
 * finds the smallest gap between neighbouring points. InvalidateScaledPoints then scales that gap
 * and the points to pixels, on a worker thread for large series, and stores the result as a
 * BarSeriesContext for OnRender to draw. A resize reruns only the scaling step. Each new scaling
 * run cancels the one before it, so only the latest result is kept.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reactive.Disposables;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    public class LinearBarSeriesElement : DataPointSeriesElementBase
    {
        /// <summary>
        /// Read-only dependency property; only the private setter, through BrushPropertyKey, can
        /// change it.
        /// </summary>
        public static DependencyProperty BrushProperty;
        private static DependencyPropertyKey BrushPropertyKey;
        /// <summary>
        /// Holds the cancellation of the scaling run in progress; assigning a new one disposes the
        /// old one, which cancels its token.
        /// </summary>
        private SerialDisposable _InvalidateDisposable = new SerialDisposable();
        /// <summary>
        /// Latest pixel-space result, replaced as a whole so that a render never sees a half-built
        /// one.
        /// </summary>
        private BarSeriesContext _ScaledContext;
        /// <summary>
        /// Smallest gaps between neighbouring points in data units, from GetSpacing; later scaled
        /// to the bar width.
        /// </summary>
        private double _XItemSize;
        private double _YItemSize;

        static LinearBarSeriesElement()
        {
            BrushPropertyKey = DependencyProperty.RegisterReadOnly("Brush", typeof(Brush), typeof(LinearBarSeriesElement), new FrameworkPropertyMetadata(null));
            BrushProperty = BrushPropertyKey.DependencyProperty;
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(LinearBarSeriesElement), new FrameworkPropertyMetadata(typeof(LinearBarSeriesElement)));
        }

        public LinearBarSeriesElement(ILinearBarSeries series) : base(series)
        {
            Brush = BrushUtility.BrushFromColor(series.Color);
        }

        // Properties

        public Brush Brush
        {
            get
            {
                return (Brush)GetValue(BrushProperty);
            }

            private set
            {
                SetValue(BrushPropertyKey, value);
            }
        }

        // Overrides

        protected override void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "Thickness":
                case "Marker":
                case "MarkerSize":
                case "Color":
                    {
                        // Only a colour change needs a new brush; the other listed properties just
                        // trigger a redraw.
                        if (e.PropertyName == "Color")
                        {
                            Brush = BrushUtility.BrushFromColor(Series?.Color);
                        }

                        InvalidateVisual();
                        break;
                    }
            }
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            if (Brush != null && Series != null)
            {
                // Read once into a local, so a rescale that finishes during this render cannot
                // swap the context part way through.
                var context = _ScaledContext;
                // Bars are drawn only with at least two scaled points and a positive width.
                if (context?.ScaledDataPoints != null && context.ScaledDataPoints.Count > 1 && context.ScaledSpacingX > 0)
                {
                    foreach (var scaledPoint in context.ScaledDataPoints)
                    {
                        // Each bar is centred on its point's x and is ScaledSpacingX wide. Its
                        // height is the distance between the point and the scaled y of zero.
                        var rect = new Rect(scaledPoint.X - context.ScaledSpacingX / 2, Math.Min(scaledPoint.Y, context.ScaledZero.Y), context.ScaledSpacingX, Math.Abs(context.ScaledZero.Y - scaledPoint.Y));
                        drawingContext.DrawRectangle(Brush, null, rect);
                    }
                }

                if (CurrentPoint != null)
                {
                    // The current point is marked with a filled circle of radius 5 in the bar
                    // colour.
                    drawingContext.DrawEllipse(Brush, null, new Point(CurrentPoint.X, CurrentPoint.Y), 5, 5);
                }
            }
        }

        protected override Task<SeriesPoint> HitTestPointAsync(Point screenPoint, CancellationToken cancelToken)
        {
            // Hit testing never reports a point for this series.
            return Task.FromResult<SeriesPoint>(null);
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo info)
        {
            InvalidateScaledPoints();
        }

        protected override void InvalidatePoints()
        {
            // Runs synchronously on the caller's thread; a null point list leaves both sizes at
            // double.MaxValue.
            var spacing = GetSpacing(DataPointSeries?.Points, CancellationToken.None);
            _XItemSize = spacing.Item1;
            _YItemSize = spacing.Item2;
            InvalidateScaledPoints();
        }

        private async void InvalidateScaledPoints()
        {
            var cancellationDispoable = new CancellationDisposable();
            var cancelToken = cancellationDispoable.Token;
            // Setting this cancels any earlier run still awaiting its result.
            _InvalidateDisposable.Disposable = cancellationDispoable;
            var points = DataPointSeries?.Points;
            var context = GetContext();
            if (points != null && context.IsValid)
            {
                var scaledContext = await GetScaledValuesAsync(points, _XItemSize, _YItemSize, context, cancelToken).ConfigureAwait(true);
                // A newer run has started, so this stale result is dropped and no redraw is
                // requested.
                if (cancelToken.IsCancellationRequested)
                {
                    return;
                }

                // May be null if scaling failed, which clears the bars on the next render.
                _ScaledContext = scaledContext;
            }

            InvalidateVisual();
            // Disposing cancels this run's token once its work is done.
            cancellationDispoable.Dispose();
        }

        // Helpers

        private async Task<BarSeriesContext> GetScaledValuesAsync(IReadOnlyCollection<DataPoint> points, double spacingX, double spacingY, DataPointSeriesContext context, CancellationToken cancelToken)
        {
            // Cancellation and any other exception both yield null rather than reaching the async
            // void caller.
            try
            {
                // Up to 1000 points are scaled inline; larger series go to the thread pool.
                if (points.Count <= 1000)
                {
                    return GetScaledValues(points, context, spacingX, spacingY, cancelToken);
                }
                else
                {
                    // Copied first so the worker thread does not enumerate the live collection.
                    var snapshot = points.ToArray();
                    return await Task.Run(() => GetScaledValues(snapshot, context, spacingX, spacingY, cancelToken), cancelToken).ConfigureAwait(true);
                }
            }
            catch (TaskCanceledException)
            {
                return null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        private BarSeriesContext GetScaledValues(IEnumerable<DataPoint> currentPoints, DataPointSeriesContext context, double spacingX, double spacingY, CancellationToken cancelToken)
        {
            var list = new List<ScaledDataPoint>();

            // The data origin (0,0) is scaled with the points and split off afterwards, giving the
            // pixel baseline the bars grow from.
            foreach (var point in currentPoints.StartWith(new DataPoint(0, 0)))
            {
                var scaledX = context.XRange.GetScaledValue(point.X, context.XScale, context.IsInvertedX);
                var scaledY = context.YRange.GetScaledValue(point.Y, context.YScale, context.IsInvertedY);
                // Flips the axis, because screen y grows downward.
                scaledY = context.ViewportHeight - scaledY;
                list.Add(new ScaledDataPoint(Math.Round(scaledX), Math.Round(scaledY), point));
                // Checked after each point, so a cancelled run stops early and returns null.
                if (cancelToken.IsCancellationRequested)
                {
                    return null;
                }
            }

            var zero = list[0];
            list.RemoveAt(0);

            // The gap is scaled as if it were a coordinate, so its pixel position still includes
            // the origin's offset.
            var scaledSpacingX = Math.Abs(context.XRange.GetScaledValue(spacingX, context.XScale, context.IsInvertedX));
            var scaledSpacingY = Math.Abs(context.YRange.GetScaledValue(spacingY, context.YScale, context.IsInvertedY));
            scaledSpacingY = context.ViewportHeight - scaledSpacingY;

            // Removing the origin's x leaves the gap's width in pixels: if zero scales to 50 and
            // the gap of 2 scales to 70, bars are 20 px wide.
            var barWidth = Math.Abs(scaledSpacingX - Math.Abs(zero.X));

            var retVal = new BarSeriesContext(zero, list, barWidth, scaledSpacingY);

            return retVal;
        }

        private (double, double) GetSpacing(IEnumerable<DataPoint> currentPoints, CancellationToken cancelToken)
        {
            var index = 0;
            var lastPoint = default(DataPoint);
            var minX = double.MaxValue;
            var minY = double.MaxValue;
            if (currentPoints != null)
            {
                foreach (var point in currentPoints)
                {
                    // Differences are taken in enumeration order and keep their sign: X of 1, 3, 4
                    // gives minX 1, and Y of 5, 2 gives minY -3.
                    if (index > 0)
                    {
                        minX = Math.Min(minX, point.X - lastPoint.X);
                        minY = Math.Min(minY, point.Y - lastPoint.Y);
                    }

                    lastPoint = point;
                    index += 1;
                }
            }
            // With fewer than two points, both values stay double.MaxValue.
            return (minX, minY);
        }

        // Types

        private class BarSeriesContext
        {
            /// <summary>
            /// Pixel-space result of one scaling run: the baseline point, the scaled bars, and the
            /// scaled gaps.
            /// </summary>
            public readonly ScaledDataPoint ScaledZero;
            public readonly List<ScaledDataPoint> ScaledDataPoints;
            public readonly double ScaledSpacingX;
            public readonly double ScaledSpacingY;

            public BarSeriesContext(ScaledDataPoint scaledZero, List<ScaledDataPoint> scaledDataPoints, double scaledSpacingX, double scaledSpacingY)
            {
                ScaledZero = scaledZero;
                ScaledDataPoints = scaledDataPoints;
                ScaledSpacingX = scaledSpacingX;
                ScaledSpacingY = scaledSpacingY;
            }
        }
    }
}
