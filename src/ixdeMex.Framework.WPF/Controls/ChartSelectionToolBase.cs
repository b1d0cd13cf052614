/*
 * Gives derived tools a rubber-band selection on a chart panel. A left press records the start
 * point and shows the box. Moves with the button held resize the box through GetSelectionPoints,
 * and the mouse is captured once the drag passes SelectionDragTolerance. A release past the
 * tolerance fixes the box, converts its corners to data ranges on the first horizontal and
 * vertical axes, then runs SelectionCompleteOverride; a shorter release resets instead. The stored
 * ranges let a zoom redraw the box at its new screen position. ResetSelection, which also runs
 * when the popup closes, clears all of this and then calls ResetSelectionOverride.
 */
using System;
using System.Linq;

using System.Windows;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    using Core.Charting;

    public abstract class ChartSelectionToolBase : ChartToolBase
    {
        /// <summary>
        /// This is null until a press and again after a reset; move and release ignore input while
        /// it is null.
        /// </summary>
        private Point? _MouseDownPoint;
        /// <summary>
        /// This stays true from completion until the next reset, so the next press clears the old
        /// selection before starting a new one.
        /// </summary>
        private bool _SelectionComplete;

        /// <summary>
        /// A drag counts only when it moves strictly more than this many pixels on either axis.
        /// Example with the default of 5: (10,10) to (15,12) gives xDiff 5 and yDiff 2, neither
        /// above 5, so the release resets.
        /// </summary>
        private double _SelectionDragTolerance;

        /// <summary>
        /// These hold the data extent of a completed selection and are null otherwise; zoom
        /// handling maps them back to screen points.
        /// </summary>
        private DataRange? _XRange;
        private DataRange? _YRange;

        protected ChartSelectionToolBase()
        {
            SelectionDragTolerance = 5;
        }

        protected double SelectionDragTolerance
        {
            get => _SelectionDragTolerance;
            set => _SelectionDragTolerance = value;
        }

        /// <summary>
        /// This evaluates to false when Selection is null instead of throwing.
        /// </summary>
        protected bool HasSelection => Panel.Selection?.IsVisible == true;
        protected ChartSelectionPopup SelectionPopup => ChartView.SelectionPopup;
        public DataRange? XRange { get => _XRange; private set => _XRange = value; }
        public DataRange? YRange { get => _YRange; private set => _YRange = value; }

        protected override void AttachPanelOverride()
        {
            Panel.MouseLeftButtonDown += OnMouseLeftButtonDown;
            Panel.MouseMove += OnMouseMove;
            Panel.MouseLeftButtonUp += OnMouseLeftButtonUp;
            ChartView.SelectionPopup.Closed += OnSelectionPopupClosed;
        }

        protected override void DetachPanelOverride()
        {
            Panel.MouseLeftButtonDown -= OnMouseLeftButtonDown;
            Panel.MouseMove -= OnMouseMove;
            Panel.MouseLeftButtonUp -= OnMouseLeftButtonUp;
            ChartView.SelectionPopup.Closed -= OnSelectionPopupClosed;
        }

        private void OnSelectionPopupClosed(object sender, EventArgs e)
        {
            ResetSelection();
        }

        public override void OnAxisUpdated(object sender, AxisUpdatedRoutedEventArgs e)
        {
            // Only zoom actions reposition the box, and only when both data ranges were resolved
            // at completion.
            if (HasSelection && Panel != null && e.Action == EAxisAction.Zoom)
            {
                if (XRange != null && YRange != null)
                {
                    var ranges = GetScreenPointsForDataRanges(XRange.Value, YRange.Value);

                    if (ranges.Item1 != null && ranges.Item2 != null)
                    {
                        // Item1 holds the horizontal viewport extent and Item2 the vertical one,
                        // so the corners pair X and Y minima, then maxima.
                        var start = new Point(ranges.Item1.Value.Min, ranges.Item2.Value.Min);
                        var end = new Point(ranges.Item1.Value.Max, ranges.Item2.Value.Max);

                        Panel.Selection.Update(start, end);
                    }
                }
            }
        }

        private void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // A press on a finished selection clears it first, including the popup and stored
            // ranges.
            if (_SelectionComplete)
            {
                ResetSelection();
            }
            _MouseDownPoint = e.GetPosition(Panel);
            // The box appears at the press itself, before any movement.
            Panel.Selection.Show(true);
        }

        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed || _SelectionComplete)
            {
                // The box follows the pointer only while a drag started by a press is still
                // unfinished.
                if (_MouseDownPoint != null && !_SelectionComplete)
                {
                    var mousePosition = e.GetPosition(Panel);

                    var newPosition = GetSelectionPoints(_MouseDownPoint.Value, mousePosition);
                    Panel.Selection.Update(newPosition.startPos, newPosition.endPos);

                    // Capture starts only past the tolerance, so a simple click is never captured;
                    // once captured, moves outside the panel still arrive. SelectionComplete and
                    // ResetSelection release the capture.
                    if (DragOverTolerance(_MouseDownPoint.Value, mousePosition))
                    {
                        Panel.CaptureMouse();
                        e.Handled = true;
                    }
                }
            }
        }

        private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (_MouseDownPoint != null)
            {
                var mousePosition = e.GetPosition(Panel);

                if (DragOverTolerance(_MouseDownPoint.Value, mousePosition))
                {
                    var newPosition = GetSelectionPoints(_MouseDownPoint.Value, mousePosition);
                    SelectionComplete(newPosition.startPos, newPosition.endPos);

                    e.Handled = true;
                }
                else
                {
                    // A click or a drag within tolerance discards the selection rather than
                    // leaving a tiny box.
                    ResetSelection();
                }
            }
        }

        /// <summary>
        /// By default the points are returned unchanged; derived tools can constrain them, for
        /// example to span a whole axis.
        /// </summary>
        protected virtual (Point startPos, Point endPos) GetSelectionPoints(Point startPoint, Point endPoint)
        {
            return (startPoint, endPoint);
        }

        private bool DragOverTolerance(Point startPos, Point endPos)
        {
            var xDiff = Math.Abs(endPos.X - startPos.X);
            var yDiff = Math.Abs(endPos.Y - startPos.Y);

            return xDiff > SelectionDragTolerance || yDiff > SelectionDragTolerance;
        }

        /// <summary>
        /// Each range comes from the first matching axis, and stays null when no such axis exists
        /// or the view or chart is null.
        /// </summary>
        private (DataRange? xRange, DataRange? yRange) GetDataRangeForScreenPoints(Point startPos, Point endPos)
        {
            DataRange? xRange = default;
            DataRange? yRange = default;

            if (Panel != null)
            {
                xRange = ChartView?.Chart?.Axes.Where(x => x.IsHorizontal()).Select(x => x.GetDataRangeForViewport(Panel.ActualWidth, startPos.X, endPos.X)).FirstOrDefault();
                yRange = ChartView?.Chart?.Axes.Where(x => x.IsVertical()).Select(x => x.GetDataRangeForViewport(Panel.ActualHeight, startPos.Y, endPos.Y)).FirstOrDefault();
            }

            return (xRange, yRange);
        }

        private (DataRange? xRange, DataRange? yRange) GetScreenPointsForDataRanges(DataRange xRange, DataRange yRange)
        {
            var viewX = ChartView?.Chart?.Axes.Where(x => x.IsHorizontal()).Select(x => x.GetViewportForDataRange(xRange, Panel.ActualWidth, true)).FirstOrDefault();
            var viewY = ChartView?.Chart?.Axes.Where(x => x.IsVertical()).Select(x => x.GetViewportForDataRange(yRange, Panel.ActualHeight, true)).FirstOrDefault();

            return (viewX, viewY);
        }

        private void SelectionComplete(Point startPos, Point endPos)
        {
            // Without an owner view there is nowhere to deliver the result, so the selection is
            // discarded.
            if (Panel.Owner == null)
            {
                ResetSelection();
                return;
            }

            // Setting this first stops further moves from resizing the box.
            _SelectionComplete = true;

            Panel.Selection.Update(startPos, endPos);
            Panel.ReleaseMouseCapture();

            // The ranges are read from the positions the selection stored after Update, not from
            // the raw arguments.
            var ranges = GetDataRangeForScreenPoints(Panel.Selection.StartPosition, Panel.Selection.EndPosition);
            XRange = ranges.xRange;
            YRange = ranges.yRange;

            // This runs last, so overrides can rely on XRange, YRange and the final box.
            SelectionCompleteOverride();
        }

        protected void ResetSelection()
        {
            _SelectionComplete = false;

            // Resetting also clears a subselection flag set by other tools.
            Panel.Selection.IsSubselection = false;
            _MouseDownPoint = null;

            Panel.Selection.Hide();
            Crosshairs.RenderEmpty();

            Panel.ReleaseMouseCapture();

            // Unlike the Panel calls above, this uses null-conditionals, so reset works on a panel
            // whose owner view is null, as in SelectionComplete.
            ChartView?.SelectionPopup?.Hide();

            XRange = null;
            YRange = null;

            ResetSelectionOverride();
        }

        protected virtual void ResetSelectionOverride() { }

        protected abstract void SelectionCompleteOverride();
    }
}
