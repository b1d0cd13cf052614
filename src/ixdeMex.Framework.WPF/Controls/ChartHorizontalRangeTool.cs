/*
 * Limits a chart drag selection to a horizontal range: the selection rectangle spans the panel's
 * full height, so only the dragged X positions matter. The completion and reset hooks walk the
 * panel's vertical axes.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using ixdeMex.Framework.Core;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ChartHorizontalRangeTool : ChartSelectionToolBase
    {
        public ChartHorizontalRangeTool() : base()
        {

        }

        /// <summary>
        /// Keeps both X values and pins Y to the panel's top and bottom; dragging from (30,40) to
        /// (90,70) on a 200-high panel yields (30,0) and (90,200).
        /// </summary>
        protected override (Point StartPoint, Point EndPoint) GetSelectionPoints(Point startPoint, Point endPoint)
        {
            startPoint.Y = 0;
            endPoint.Y = Panel.ActualHeight;

            return (startPoint, endPoint);
        }

        private IEnumerable<IAxis> GetAxes()
        {
            return Panel.Axes.Where(x => x.IsVertical());
        }

        #region Interaction hooks
        protected override void SelectionCompleteOverride()
        {
            foreach (var axis in GetAxes())
            {
                var start = Panel.Selection.StartPosition.X;
                var end = Panel.Selection.EndPosition.X;
            }
        }

        protected override void ResetSelectionOverride()
        {
            foreach (var axis in GetAxes())
            {
            }
        }
        #endregion
    }
}
