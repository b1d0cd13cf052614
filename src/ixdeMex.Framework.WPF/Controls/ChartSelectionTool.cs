/*
 * Turns a rectangle on the chart panel into a selection of data points, and also works the other
 * way, fitting a rectangle around points that are handed in. A finished drag, a reset or a series
 * update all reach SelectDataFromViewport. It maps the rectangle's pixel edges to value ranges on
 * each visible series' axes, keeps the points inside them, stores the total on the selection and
 * passes the groups to the chart view. SelectViewportFromData builds a pixel bounding box from the
 * given points and then goes through that same path.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ChartSelectionTool : ChartSelectionToolBase
    {
        /// <summary>
        /// True only while ChartView.SelectedPoints is being assigned; SelectViewportFromData
        /// returns at once while it is set, so a call that comes back during that assignment cannot
        /// start a new selection.
        /// </summary>
        private bool _IsUpdatingSelectedPoints;

        public ChartSelectionTool()
        {

        }

        protected override void SelectionCompleteOverride()
        {
            SelectDataFromViewport(Panel.Selection.StartPosition, Panel.Selection.EndPosition);
        }

        protected override void ResetSelectionOverride()
        {
            UpdateSelectedPoints(null);
        }

        public override void OnSeriesUpdated(object sender, SeriesUpdatedRoutedEventArgs e)
        {
            // Only updates redo the selection, using the rectangle already drawn, so the selected
            // points and their count follow changed data.
            if(e.Action == SeriesAction.Update && HasSelection)
            {
                SelectDataFromViewport(Panel.Selection.StartPosition, Panel.Selection.EndPosition);
            }
        }

        internal void SelectViewportFromData(IEnumerable<SeriesDataPoints> groups)
        {
            if(_IsUpdatingSelectedPoints)
                return;

            if(groups == null)
            {
                ResetSelection();
                return;
            }

            // Starts at the far corner and the origin so the first group's positions replace them;
            // with no groups, maxPos stays at (0,0), fails the area check below and the selection
            // is reset.
            var minPos = new Point(Panel.ActualWidth, Panel.ActualHeight);
            Point maxPos = default;

            foreach (var group in groups)
            {
                var (minX, maxX) = (double.MaxValue, double.MinValue);
                var (minY, maxY) = (double.MaxValue, double.MinValue);
                foreach (var point in group.DataPoints)
                {
                    minX = System.Math.Min(minX, point.X);
                    maxX = System.Math.Max(maxX, point.X);
                    minY = System.Math.Min(minY, point.Y);
                    maxY = System.Math.Max(maxY, point.Y);
                }

                var minXPostion = GetAxisValueViewportPosition(group.Series.XAxis, minX);
                var maxXPostion = GetAxisValueViewportPosition(group.Series.XAxis, maxX);
                var minYPostion = GetAxisValueViewportPosition(group.Series.YAxis, minY);
                var maxYPostion = GetAxisValueViewportPosition(group.Series.YAxis, maxY);

                minPos.X = System.Math.Min(minXPostion, minPos.X);
                minPos.Y = System.Math.Min(minYPostion, minPos.Y);
                maxPos.X = System.Math.Max(maxXPostion, maxPos.X);
                maxPos.Y = System.Math.Max(maxYPostion, maxPos.Y);
            }

            // Clamps the box to the panel; for example, with a width of 400 a maxPos.X of 520
            // becomes 400.
            minPos.X = System.Math.Max(0, minPos.X);
            minPos.Y = System.Math.Max(0, minPos.Y);
            maxPos.X = System.Math.Min(Panel.ActualWidth, maxPos.X);
            maxPos.Y = System.Math.Min(Panel.ActualHeight, maxPos.Y);

            // A box with no area, such as one point or points in a single column, resets the
            // selection instead.
            if(maxPos.X > minPos.X && maxPos.Y > minPos.Y)
            {
                SelectDataFromViewport(minPos, maxPos);
            }
            else
            {
                ResetSelection();
            }
        }

        /// <summary>
        /// Uses the panel height as the pixel extent for vertical axes and the width for the
        /// others.
        /// </summary>
        private double GetAxisValueViewportPosition(IAxis axis, double value)
        {
            if(axis.IsVertical())
            {
                return axis.GetViewportPositionForValue(Panel.ActualHeight, value);
            }
            else
            {
                return axis.GetViewportPositionForValue(Panel.ActualWidth, value);
            }
        }

        private void SelectDataFromViewport(Point startPos, Point endPos)
        {
            var seriesGroups = Panel.Owner?.Chart?.Series;
            if(seriesGroups != null)
            {
                // Flattens the members of series groups and unions them with the top-level series,
                // so nested series are searched; Union also drops duplicates.
                var childSeries = seriesGroups.OfType<ISeriesGroupSeries>()
                                              .SelectMany(g => g.Series);

                var dataGroups = seriesGroups.Union(childSeries)
                                             .OfType<IDataPointSeries>()
                                             .Where(x => x.XAxis != null && x.YAxis != null && x.IsVisible)
                                             .Select(x => new SeriesDataPoints(x, GetPointsWithinViewport(x, startPos, endPos)))
                                             .ToList();

                // Adds up the points across all series; this total sets ItemCount and decides
                // whether the popup shows.
                var pointCount = dataGroups.Sum(x => x.DataPoints.Count);

                if(Panel.Selection != null)
                {
                    Panel.Selection.ItemCount = pointCount;
                }

                UpdateSelectedPoints(dataGroups);

                if(SelectionPopup.CanShow() && pointCount > 0)
                {
                    SelectionPopup.Show();
                }
                else
                {
                    SelectionPopup.Hide();
                }
            }
        }

        private List<DataPoint> GetPointsWithinViewport(IDataPointSeries series, Point startPos, Point endPos)
        {
            var xAxisRange = GetAxisValueRange(series.XAxis, startPos, endPos);
            var yAxisRange = GetAxisValueRange(series.YAxis, startPos, endPos);

            // If either axis gives an invalid range, this series still becomes a group, but with
            // no points.
            if(!xAxisRange.IsValid() || !yAxisRange.IsValid())
                return new List<DataPoint>();

            return series.Points.Where(p => xAxisRange.IsWithin(p.X) && yAxisRange.IsWithin(p.Y))
                                .ToList();
        }

        private DataRange GetAxisValueRange(IAxis axis, Point startPos, Point endPos)
        {
            if(axis.IsVertical())
            {
                return axis.GetDataRangeForViewport(Panel.ActualHeight, startPos.Y, endPos.Y);
            }
            else
            {
                return axis.GetDataRangeForViewport(Panel.ActualWidth, startPos.X, endPos.X);
            }
        }

        private void UpdateSelectedPoints(IEnumerable<SeriesDataPoints> groups)
        {
            if(ChartView != null && !_IsUpdatingSelectedPoints)
            {
                // This is a reference comparison, so assigning the same collection instance again
                // is skipped.
                if(ChartView.SelectedPoints != groups)
                {
                    _IsUpdatingSelectedPoints = true;
                    ChartView.SelectedPoints = groups;
                    _IsUpdatingSelectedPoints = false;
                }
            }
        }
    }
}
