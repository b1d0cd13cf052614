/*
 * Narrows the drag selection to a full-width horizontal band and publishes its vertical extent as
 * the view's selection. The popup is shown when it can be; otherwise the whole selection is reset.
 */
using System.Collections.Generic;
using System.Linq;

using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    using Core.Charting;

    public class ChartVerticalRangeTool : ChartSelectionToolBase
    {
        public ChartVerticalRangeTool() { }

        protected override (Point startPos, Point endPos) GetSelectionPoints(Point startPoint, Point endPoint)
        {
            // Override X positions so box spans entire plot area
            startPoint.X = 0;
            // Example: with a panel width of 800, a drag from (120,40) to (300,90) becomes (0,40)
            // to (800,90), so only the Y values from the drag matter.
            endPoint.X = Panel.ActualWidth;

            return (startPoint, endPoint);
        }

        private IEnumerable<IAxis> GetAxes()
        {
            return Panel.Axes.Where(x => x.IsVertical());
        }

        protected override void SelectionCompleteOverride()
        {
            var y0 = Panel.Selection.StartPosition.Y;
            var y1 = Panel.Selection.EndPosition.Y;

            // The selection is built from the box's Y positions in panel pixels, scaled against
            // the panel height.
            ChartView.Selection = ChartSelection.CreateVerticalFromViewport(Panel.Axes, y0, y1, Panel.ActualHeight);

            if (SelectionPopup.CanShow())
            {
                SelectionPopup.Show();
            }
            else
            {
                SelectionPopup.Hide();
                // The reset hides the band and, through ResetSelectionOverride, clears the
                // Selection that was just set.
                ResetSelection();
            }
        }

        protected override void ResetSelectionOverride()
        {
            // The check is needed because a reset can run when the panel has no owner view.
            if (ChartView != null) ChartView.Selection = null;
        }
    }
}
