/*
 * Maps each ChartTool value to a new, unattached tool instance.
 */
using System;

namespace ixdeMex.Framework.WPF.Controls
{
    using Core.Charting;

    public class ChartToolFactory
    {
        /// <summary>
        /// A new instance is built on every call; callers attach it with AttachPanel.
        /// </summary>
        public static ChartToolBase Create(ChartTool tool)
        {
            switch (tool)
            {
                case ChartTool.NoneTool:
                    return new ChartNoneTool();

                case ChartTool.ZoomTool:
                    return new ChartZoomTool();

                case ChartTool.SelectionTool:
                    return new ChartSelectionTool();

                case ChartTool.PlacementTool:
                    return new ChartPlacementTool();

                case ChartTool.SelectionPlacementTool:
                    return new ChartSelectionPlacementTool();

                case ChartTool.HorizontalRangeTool:
                    return new ChartHorizontalRangeTool();

                case ChartTool.VerticalRangeTool:
                    return new ChartVerticalRangeTool();

                // Any value without a case lands here, including cast integers, so a new ChartTool
                // member needs a matching case.
                default:
                    throw new NotSupportedException();
            }
        }
    }
}
