/*
 * Lets the user pick a placement point inside a selection box that is already visible. While
 * attached, it flags the panel's selection as a subselection and listens to the chart view's
 * preview mouse events. Presses and releases inside the visible box are marked handled; a release
 * passes the panel-relative point to SelectPlacement. Mouse moves are consumed while the box is
 * visible and draw crosshairs clipped to the box. Closing the selection popup clears the
 * crosshairs, hides the box and the selected points, and switches the view back to the selection
 * tool.
 */
using System;

using System.Windows;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    using Core.Charting;

    public class ChartSelectionPlacementTool : ChartPlacementToolBase
    {
        public ChartSelectionPlacementTool() { }

        protected override void AttachPanelOverride()
        {
            // DetachPanelOverride clears this flag again and nulls SelectedPlacement, so detaching
            // returns the view to plain selection state.
            Panel.Selection.IsSubselection = true;

            // Preview events tunnel before bubbling events, so setting Handled here keeps clicks
            // inside the box away from later handlers on the route, such as bubbling
            // MouseLeftButtonDown handlers on the panel.
            ChartView.PreviewMouseLeftButtonDown += OnPreviewMouseLeftButtonDown;
            ChartView.PreviewMouseLeftButtonUp += OnPreviewMouseLeftButtonUp;
            ChartView.PreviewMouseMove += OnPreviewMouseMove;

            ChartView.SelectionPopup.Closed += OnPopupClosed;

            base.AttachPanelOverride();
        }

        protected override void DetachPanelOverride()
        {
            ChartView.PreviewMouseLeftButtonDown -= OnPreviewMouseLeftButtonDown;
            ChartView.PreviewMouseLeftButtonUp -= OnPreviewMouseLeftButtonUp;
            ChartView.PreviewMouseMove -= OnPreviewMouseMove;

            ChartView.SelectionPopup.Closed -= OnPopupClosed;

            Panel.Selection.IsSubselection = false;
            ChartView.SelectedPlacement = null;

            base.DetachPanelOverride();
        }

        private void OnPreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (IsWithinSubselection(e))
            {
                // The press is only swallowed; the placement is made on the matching release.
                e.Handled = true;
            }
        }

        private void OnPreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (IsWithinSubselection(e))
            {
                PerformSubselection(e);
                e.Handled = true;
            }
        }

        private void OnPreviewMouseMove(object sender, MouseEventArgs e)
        {
            // While the box is visible, every move is consumed, even one outside the box; outside
            // it, only the crosshairs are cleared.
            if (IsSubselection())
            {
                MoveSubselection(e);
                e.Handled = true;
            }
        }

        private void OnPopupClosed(object sender, EventArgs e)
        {
            // The crosshairs are cleared before the box is hidden, and the tool switch comes last,
            // after the selected points are dropped.
            Crosshairs.RenderEmpty();
            Panel.Selection.Hide();

            ChartView.SelectedPoints = null;
            ChartView.SelectedTool = ChartTool.SelectionTool;
        }

        private bool IsSubselection()
        {
            return Panel.Selection.IsVisible;
        }

        private bool IsWithinSubselection(MouseEventArgs e)
        {
            // When the box is hidden, this returns false without reading the mouse position.
            if (IsSubselection())
            {
                var mousePosition = e.GetPosition(Panel);
                return Panel.Selection.IsWithin(mousePosition);
            }
            else
            {
                return false;
            }
        }

        private void PerformSubselection(MouseEventArgs e)
        {
            var mousePosition = e.GetPosition(Panel);
            SelectPlacement(mousePosition);
        }

        private void MoveSubselection(MouseEventArgs e)
        {
            var mousePosition = e.GetPosition(Panel);

            if (Panel.Selection.IsWithin(mousePosition))
            {
                // The crosshairs are bounded by the box's start and end corners, so they stay
                // inside the subselection.
                Crosshairs.RenderCrosshairsWithin(mousePosition, ChartView.SubselectionCrosshairs, Panel.Selection.StartPosition, Panel.Selection.EndPosition);
            }
            else
            {
                Crosshairs.RenderEmpty();
            }
        }
    }
}
