/*
 * Copies DockPanel.Dock from each newly added visual child onto the presenter itself, so the
 * content's dock setting takes effect when the presenter sits in a DockPanel.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{

    public class NavBarContentPresenter : ContentPresenter
    {
        protected override void OnVisualChildrenChanged(DependencyObject visualAdded, DependencyObject visualRemoved)
        {
            base.OnVisualChildrenChanged(visualAdded, visualRemoved);
            if (visualAdded is UIElement addedChild)
            {
                var Dock = DockPanel.GetDock(addedChild);
                DockPanel.SetDock(this, Dock);
            }
        }
    }
}
