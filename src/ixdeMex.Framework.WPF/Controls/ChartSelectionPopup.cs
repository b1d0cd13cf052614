/*
 * A popup that shows a chart's selection template beside the area currently selected on the
 * chart's panel, and closes when the user clicks elsewhere.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ChartSelectionPopup:Popup
    {
        private readonly ChartView _ChartView;
        public ChartSelectionPopup(ChartView chartView)
        {
            _ChartView = chartView;
            Placement = PlacementMode.Right;
            StaysOpen = false;
            AllowsTransparency = true;
        }
        
        public bool CanShow()
        {
            return _ChartView.SelectionPopupTemplate != null;
        }
        public void Show()
        {
            var selection = _ChartView.Panel.Selection;

            PlacementTarget = _ChartView.Panel;
            // The placement rectangle spans the selection's start and end points, so the popup
            // opens to the right of the selected area.
            PlacementRectangle = new Rect(selection.StartPosition, selection.EndPosition);
            StaysOpen = false;
            IsOpen = true;
        }
        public void Hide()
        {
            IsOpen = false;
        }
    }
}
