/*
 * Maps a point on the chart panel to one value per chart axis, stores that list as the chart
 * view's selected placement, and draws placement crosshairs at the point. Subclasses choose which
 * input calls SelectPlacement; detaching clears those crosshairs before the base detach runs.
 */
using System.Linq;
using System.Windows;
using ixdeMex.Framework.Core.Annotation;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Annotation;

namespace ixdeMex.Framework.WPF.Controls
{
    public abstract class ChartPlacementToolBase : ChartToolBase
    {
        #region Private members
        private bool _IsUpdatingSelectedPlacement;
        #endregion
        #region Constructors

        protected ChartPlacementToolBase() : base()
        {

        }
        #endregion

        #region ChartToolBase Overrides

        protected override void DetachPanelOverride()
        {
            // Leaves no placement crosshairs behind on the panel.
            Crosshairs.ClearPlacementCrosshairs();
            base.DetachPanelOverride();
        }

        #endregion


        #region Private Methods



        protected void SelectPlacement(Point screenPoint)
        {
            _IsUpdatingSelectedPlacement = true;

            // A null Chart leaves SelectedPlacement null rather than an empty list; otherwise the
            // list follows the chart's axis order.
            ChartView.SelectedPlacement = ChartView.Chart?.Axes
                        .Select(x =>
                        {
                            // Horizontal axes read X against the panel width and others read Y
                            // against the height; for example on a 200-high panel, Y 50 is passed
                            // as position 50 of 200.
                            var viewportSize = x.IsHorizontal() ? Panel.ActualWidth : Panel.ActualHeight;
                            var viewportPosition = x.IsHorizontal() ? screenPoint.X : screenPoint.Y;
                            var value = x.GetValueForViewportPosition(viewportSize, viewportPosition);

                            return new AxisValue(x, value);
                        })
                        .ToList();

            // Crosshairs are drawn after the placement is stored, and take the view's subselection
            // crosshairs setting.
            Crosshairs.SetPlacementCrosshairs(screenPoint, ChartView.SubselectionCrosshairs);

            _IsUpdatingSelectedPlacement = false;
        }

        #endregion
    }
}
