/*
 * Base for chart tools that bind to one ChartPanel at a time. AttachPanel stores the panel before
 * running the attach hook, and DetachPanel runs the detach hook before clearing it, so both hooks
 * can reach Panel and ChartView. ChartView and Crosshairs are looked up from the panel on every
 * access, and the axis and series callbacks do nothing unless overridden.
 */
using System.Linq;

using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    using Core.Charting;

    public abstract class ChartToolBase : ISeriesUpdated, IAxisUpdated
    {
        private ChartPanel _Panel;

        protected ChartToolBase() { }

        protected ChartPanel Panel => _Panel;
        protected ChartView ChartView => Panel.Owner;
        protected ChartCrosshairs Crosshairs => Panel.Children.OfType<ChartCrosshairs>().FirstOrDefault();

        public void AttachPanel(ChartPanel panel)
        {
            _Panel = panel;
            AttachPanelOverride();
        }

        protected virtual void AttachPanelOverride() { }

        public void DetachPanel()
        {
            DetachPanelOverride();
            _Panel = null;
        }

        protected virtual void DetachPanelOverride() { }

        public virtual void OnSeriesUpdated(object sender, SeriesUpdatedRoutedEventArgs e) { }
        public virtual void OnAxisUpdated(object sender, AxisUpdatedRoutedEventArgs e) { }
    }
}
