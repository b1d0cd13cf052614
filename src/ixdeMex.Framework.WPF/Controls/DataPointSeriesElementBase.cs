/*
 * A WPF chart element base for series made of data points: it tracks the point under the mouse
 * (CurrentPoint) and a clicked point (SelectedPoint), copies both onto the series, and shows a
 * popup for the selection. Mouse positions relative to the element go to the overridable
 * HitTestPointAsync, whose results return on the dispatcher to set CurrentPoint. A left click
 * while CurrentPoint is set copies it to SelectedPoint, which opens the popup, and closing the
 * popup clears the selection again. Axis and collection changes call the InvalidatePoints hook,
 * and GetContext gives subclasses the ranges and scales they need to map points.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Reactive.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataPointSeriesElementBase : SeriesElementBase
    {
        /// <summary>
        /// Snapshot of axis ranges, scales, inversion and viewport size; callers check IsValid
        /// before using the numbers.
        /// </summary>
        public struct DataPointSeriesContext
        {
            public readonly IReadOnlyCollection<DataPoint> Points;
            public readonly DataRange XRange;
            public readonly DataRange YRange;
            public readonly double XScale;
            public readonly double YScale;
            public readonly bool IsInvertedX;
            public readonly bool IsInvertedY;
            public readonly double ViewportWidth;
            public readonly double ViewportHeight;
            public readonly bool IsValid;

            /// <summary>
            /// A default struct has IsValid false and every number zero, which is what Invalid
            /// hands out.
            /// </summary>
            private static DataPointSeriesContext _Invalid = new DataPointSeriesContext();

            public static DataPointSeriesContext Invalid
            {
                get
                {
                    return _Invalid;
                }
            }

            /// <summary>
            /// The chained this() zero-fills every field first, as a struct constructor must assign
            /// all fields before returning, and IsValid becomes true only on this path.
            /// </summary>
            public DataPointSeriesContext(DataRange xRange, DataRange yRange, double xScale, double yScale, bool isInvertedX, bool isInvertedY, double viewportWidth, double viewportHeight) : this()
            {
                this.XRange = xRange;
                this.YRange = yRange;
                this.XScale = xScale;
                this.YScale = yScale;
                this.IsInvertedX = isInvertedX;
                this.IsInvertedY = isInvertedY;
                this.ViewportWidth = viewportWidth;
                this.ViewportHeight = viewportHeight;
                this.IsValid = true;
            }
        }

        private readonly ContentPresenter _PopupContent;
        private readonly Popup _Popup;

        public DataPointSeriesElementBase(IDataPointSeries series) : base(series)
        {
            _PopupContent = new ContentPresenter();
            // With StaysOpen false, a click outside closes the popup, and OnPopupClosed then
            // clears SelectedPoint. The popup opens below the PlacementRectangle that
            // OnSelectedPointChanged sets.
            _Popup = new Popup()
            {
                PlacementTarget = this,
                Placement = PlacementMode.Bottom,
                StaysOpen = false,
                AllowsTransparency = true,
                Child = _PopupContent
            };

            // Collection changes are only observed when Points implements
            // INotifyCollectionChanged. CollectionChangedEventManager holds the handler weakly, so
            // the series collection does not keep this element alive.
            if (series?.Points is INotifyCollectionChanged) CollectionChangedEventManager.AddHandler((INotifyCollectionChanged)series.Points, OnSeriesCollectionChanged);

            _PopupContent.SetBinding(ContentControl.ContentProperty, new Binding() { Source = series });
            _PopupContent.SetBinding(ContentPresenter.ContentTemplateProperty, new Binding("PopupTemplate") { Source = this });

            _Popup.Opened += OnPopupOpened;
            _Popup.Closed += OnPopupClosed;

            // Hit tests finish later on other threads, so results are brought back to the
            // dispatcher before the dependency property is set. The IsMouseOver filter drops a
            // result that arrives after the mouse has left, so it cannot bring back a point the
            // leave handler already cleared.
            this.WhenMouseMove().
                Select(x => x.EventArgs.GetPosition(this)).
                SelectMany((x, ct) => HitTestPointAsync(x, ct)).
                ObserveOnDispatcher().
                Where(__ => IsMouseOver).
                Subscribe(x => CurrentPoint = x);

            // Clearing CurrentPoint closes the tooltip through OnCurrentPointChanged.
            this.WhenMouseLeave().Subscribe(x => CurrentPoint = null);
        }

        protected IDataPointSeries DataPointSeries
        {
            get
            {
                return (IDataPointSeries)Series;
            }
        }

        #region Mouse over / Focus point

        /// <summary>
        /// Read-only dependency property: only this class can set it, through the key.
        /// AffectsRender redraws the element whenever the hovered point changes.
        /// </summary>
        private static DependencyPropertyKey CurrentPointPropertyKey = DependencyProperty.RegisterReadOnly(
            "CurrentPoint", typeof(SeriesPoint), typeof(DataPointSeriesElementBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender,
                (d, e) => ((DataPointSeriesElementBase)d).OnCurrentPointChanged((SeriesPoint)e.OldValue, (SeriesPoint)e.NewValue),
                (d, v) => ((DataPointSeriesElementBase)d).CoerceCurrentPoint((SeriesPoint)v)));

        public static DependencyProperty CurrentPointProperty = CurrentPointPropertyKey.DependencyProperty;

        /// <summary>
        /// The object this element last put on Chart.CurrentPoint, kept so that clearing only
        /// removes the chart's point while it is still this element's own.
        /// </summary>
        private SeriesDataPoints _ChartCurrentPoint;

        public SeriesPoint CurrentPoint
        {
            get
            {
                return (SeriesPoint)GetValue(CurrentPointProperty);
            }
            private set
            {
                SetValue(CurrentPointPropertyKey, value);
            }
        }

        private void OnCurrentPointChanged(SeriesPoint oldValue, SeriesPoint newValue)
        {
            var dataPointSeries = this.DataPointSeries;

            if (newValue != null)
            {
                if (Chart != null && dataPointSeries != null)
                {
                    dataPointSeries.CurrentPoint = newValue?.TargetPoint.UnscaledPoint;
                    // The series and the chart are updated only when both exist, but the tooltip
                    // is shown either way.
                    Chart.CurrentPoint = _ChartCurrentPoint = new SeriesDataPoints(dataPointSeries, newValue.TargetPoint.UnscaledPoint);
                }
                ShowToolTip();
            }
            else
            {
                // If another series has since replaced the chart's current point, the reference
                // check fails and that point is left alone.
                if (Chart != null && _ChartCurrentPoint != null && ReferenceEquals(_ChartCurrentPoint, Chart.CurrentPoint))
                {
                    dataPointSeries.CurrentPoint = newValue?.TargetPoint.UnscaledPoint;
                    Chart.CurrentPoint = _ChartCurrentPoint = null;
                }
                CloseToolTip();
            }
        }

        /// <summary>
        /// Returning UnsetValue rejects the new value, so the property keeps its old one and no
        /// change callback runs. For example, with the current point at (3, 7), a fresh hit-test
        /// result at (3, 7) is ignored, while (4, 7) or null is accepted.
        /// </summary>
        private object CoerceCurrentPoint(SeriesPoint baseValue)
        {
            if (CurrentPoint != null && baseValue != null &&
                CurrentPoint.UnscaledX == baseValue.UnscaledX && CurrentPoint.UnscaledY == baseValue.UnscaledY)
            {
                return DependencyProperty.UnsetValue;
            }
            else
            {
                return baseValue;
            }
        }

        #endregion

        #region Selected point

        public static readonly DependencyProperty SelectedPointProperty = DependencyProperty.Register(
            "SelectedPoint", typeof(SeriesPoint), typeof(DataPointSeriesElementBase),
            new FrameworkPropertyMetadata(null,
                (d, e) => ((DataPointSeriesElementBase)d).OnSelectedPointChanged((SeriesPoint)e.OldValue, (SeriesPoint)e.NewValue)));

        public SeriesPoint SelectedPoint
        {
            get
            {
                return (SeriesPoint)GetValue(SelectedPointProperty);
            }
            set
            {
                SetValue(SelectedPointProperty, value);
            }
        }

        /// <summary>
        /// The series receives the unscaled data point, while the popup is placed from the
        /// SeriesPoint's own X and Y.
        /// </summary>
        private void OnSelectedPointChanged(SeriesPoint oldValue, SeriesPoint newValue)
        {
            var dataPointSeries = this.DataPointSeries;

            if (dataPointSeries != null)
            {
                dataPointSeries.SelectedPoint = newValue?.TargetPoint.UnscaledPoint;
            }

            // The placement rectangle is set before IsOpen so the popup opens at the new point. A
            // null value closes the popup; its Closed handler sets null again, which is no change,
            // so no loop follows.
            if (newValue != null) _Popup.PlacementRectangle = new Rect(newValue.X, newValue.Y, 5, 5);
            _Popup.IsOpen = (newValue != null);
        }

        #endregion

        #region Other properties

        public static readonly DependencyProperty PopupTemplateProperty = DependencyProperty.Register(
            "PopupTemplate", typeof(DataTemplate), typeof(DataPointSeriesElementBase),
            new FrameworkPropertyMetadata((PropertyChangedCallback)null));

        public DataTemplate PopupTemplate
        {
            get
            {
                return (DataTemplate)GetValue(PopupTemplateProperty);
            }
            set
            {
                SetValue(PopupTemplateProperty, value);
            }
        }

        #endregion

        /// <summary>
        /// Points match by their unscaled X and Y, not by reference, so a point rebuilt after
        /// rescaling still counts as the hovered one. The same holds for IsSelectedPoint.
        /// </summary>
        protected bool IsCurrentPoint(ScaledDataPoint point)
        {
            return (CurrentPoint != null && CurrentPoint.TargetPoint.UnscaledPoint.X == point.UnscaledPoint.X && CurrentPoint.TargetPoint.UnscaledPoint.Y == point.UnscaledPoint.Y);
        }

        protected bool IsSelectedPoint(ScaledDataPoint point)
        {
            return (SelectedPoint != null && SelectedPoint.TargetPoint.UnscaledPoint.X == point.UnscaledPoint.X && SelectedPoint.TargetPoint.UnscaledPoint.Y == point.UnscaledPoint.Y);
        }

        #region Event handling

        /// <summary>
        /// Redraws so subclasses can render the selected-point state now that the popup shows.
        /// </summary>
        private void OnPopupOpened(object sender, EventArgs e)
        {
            InvalidateVisual();
        }

        /// <summary>
        /// This is the path by which a dismissed popup removes the selection and its highlight.
        /// </summary>
        private void OnPopupClosed(object sender, EventArgs e)
        {
            SelectedPoint = null;
            InvalidateVisual();
        }

        /// <summary>
        /// Marking the press handled while a point is hovered stops the click from reaching other
        /// handlers along the route that ignore handled events.
        /// </summary>
        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (CurrentPoint != null) e.Handled = true;
            base.OnPreviewMouseLeftButtonDown(e);
        }

        /// <summary>
        /// Releasing the button over a hovered point selects it, which opens the popup.
        /// </summary>
        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            if (CurrentPoint != null)
            {
                SelectedPoint = CurrentPoint;
                e.Handled = true;
            }
            base.OnPreviewMouseLeftButtonUp(e);
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
        }

        /// <summary>
        /// Axis extents or scale changed, so cached point positions in subclasses must be rebuilt.
        /// </summary>
        internal override void OnAxisUpdated()
        {
            base.OnAxisUpdated();
            InvalidatePoints();
        }

        protected override void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            base.OnSeriesPropertyChanged(sender, e);

            switch (e.PropertyName)
            {
                // A swapped axis on the series changes how every point maps to the element, so the
                // points are rebuilt.
                case nameof(DataPointSeries.XAxis):
                case nameof(DataPointSeries.YAxis):
                    InvalidatePoints();
                    break;
            }
        }

        protected virtual void OnSeriesCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // After a Reset the old points may be gone, so hover and selection are both dropped;
            // clearing the selection also closes the popup.
            if (e.Action == NotifyCollectionChangedAction.Reset)
            {
                SelectedPoint = null;
                CurrentPoint = null;
            }

            InvalidatePoints();
            // Every collection change, not only Reset, raises SeriesUpdated with DataUpdated.
            RaiseEvent(new SeriesUpdatedRoutedEventArgs(SeriesView.SeriesUpdatedEvent, SeriesAction.DataUpdated));
        }

        /// <summary>
        /// When the element joins a chart while a point is hovered, the hover is pushed to the new
        /// chart at once. The old chart's current point is not touched here.
        /// </summary>
        protected override void OnChartUpdated(ChartView oldValue, ChartView newValue)
        {
            var dataPointSeries = this.DataPointSeries;

            if (newValue != null && dataPointSeries != null && CurrentPoint != null)
            {
                newValue.CurrentPoint = _ChartCurrentPoint = new SeriesDataPoints(dataPointSeries, CurrentPoint.TargetPoint.UnscaledPoint);
            }
        }

        #endregion

        /// <summary>
        /// Empty hook for subclasses that cache scaled points; the base keeps no point state.
        /// </summary>
        protected virtual void InvalidatePoints()
        {
        }

        /// <summary>
        /// The base always reports no hit, so CurrentPoint stays null unless a subclass overrides
        /// this. The token comes from the Rx SelectMany.
        /// </summary>
        protected virtual Task<SeriesPoint> HitTestPointAsync(Point screenPoint, CancellationToken cancelToken)
        {
            return Task.FromResult<SeriesPoint>(null);
        }

        /// <summary>
        /// Returns Invalid when there is no series, when either axis is missing, or when either
        /// axis's CurrentExtents fails IsValid. X is scaled against RenderSize.Width and Y against
        /// RenderSize.Height, which may still be zero before the first layout.
        /// </summary>
        protected DataPointSeriesContext GetContext()
        {
            var dataPointSeries = this.DataPointSeries;

            var width = RenderSize.Width;
            var height = RenderSize.Height;

            var xAxis = dataPointSeries?.XAxis;
            var yAxis = dataPointSeries?.YAxis;

            if (xAxis != null && yAxis != null)
            {
                var xRange = xAxis.CurrentExtents;
                var yRange = yAxis.CurrentExtents;

                if (xRange.IsValid() && yRange.IsValid())
                {
                    var xScale = xRange.GetScale(width);
                    var yScale = yRange.GetScale(height);

                    return new DataPointSeriesContext(xRange, yRange, xScale, yScale, xAxis.IsInverted,
                                                      yAxis.IsInverted, width, height);
                }
            }

            return DataPointSeriesContext.Invalid;
        }
    }
}
