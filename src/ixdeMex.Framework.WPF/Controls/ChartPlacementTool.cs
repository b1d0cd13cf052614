/*
 * Places a chart marker where the left mouse button is released, passing the position relative to
 * the panel to the base SelectPlacement. The handler is added on panel attach and removed on
 * detach, each before the base call.
 */
using System.Windows;
using System.Windows.Input;
using ixdeMex.Framework.Core;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ChartPlacementTool : ChartPlacementToolBase
    {
        #region Constructors
        public ChartPlacementTool() : base()
        {

        }

        #endregion
        #region Method Overrides
        protected override void AttachPanelOverride()
        {
            Panel.MouseLeftButtonUp += OnMouseLeftButtonUp;
            base.AttachPanelOverride();
        }

        protected override void DetachPanelOverride()
        {
            Panel.MouseLeftButtonUp -= OnMouseLeftButtonUp;
            base.DetachPanelOverride();
        }

        private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            var screenPosition = e.GetPosition(Panel);
            SelectPlacement(screenPosition);
            // Stops the release from bubbling on to parent elements.
            e.Handled = true;
        }

        #endregion
    }
}
