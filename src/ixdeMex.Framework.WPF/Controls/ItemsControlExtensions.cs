using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Finds the parts of an ItemsControl's template (its items host and scroll viewer) and the
    /// item container at a point, for the drag, drop and current-item code.
    /// </summary>
    public static class ItemsControlExtensions
    {
        /// <summary>
        /// The panel that holds the item containers, or null before the template is applied.
        /// </summary>
        public static Panel GetItemsHost(this System.Windows.Controls.ItemsControl itemsControl)
        {
            return itemsControl.FindChild<Panel>(x => x.IsItemsHost);
        }

        /// <summary>
        /// The orientation of the items host when it has one (stack and wrap panels), else Vertical.
        /// </summary>
        public static Orientation GetItemsPanelOrientation(this System.Windows.Controls.ItemsControl itemsControl)
        {
            switch (itemsControl.GetItemsHost())
            {
                case StackPanel stackPanel:
                    return stackPanel.Orientation;
                case VirtualizingStackPanel virtualizingStackPanel:
                    return virtualizingStackPanel.Orientation;
                case WrapPanel wrapPanel:
                    return wrapPanel.Orientation;
                default:
                    return Orientation.Vertical;
            }
        }

        /// <summary>
        /// The scroll viewer in the control's template, or null.
        /// </summary>
        public static ScrollViewer GetScrollHost(this System.Windows.Controls.ItemsControl itemsControl)
        {
            return itemsControl.FindChild<ScrollViewer>();
        }

        /// <summary>
        /// The item container under a point (relative to the control), or null.
        /// </summary>
        public static UIElement GetItemContainerAt(this System.Windows.Controls.ItemsControl itemsControl, Point position)
        {
            if (!(itemsControl.InputHitTest(position) is DependencyObject hit))
                return null;
            return itemsControl.ContainerFromElement(hit) as UIElement;
        }

        /// <summary>
        /// The item container whose extent along the orientation takes in the point (its Y for
        /// Vertical, its X for Horizontal), so that a point beside an item still finds it; or null.
        /// </summary>
        public static UIElement GetItemContainerAt(this System.Windows.Controls.ItemsControl itemsControl, Point position, Orientation orientation)
        {
            for (int i = 0; i < itemsControl.Items.Count; i++)
            {
                if (!(itemsControl.ItemContainerGenerator.ContainerFromIndex(i) is FrameworkElement container) || !container.IsVisible)
                    continue;
                var bounds = container.TransformToAncestor(itemsControl).TransformBounds(new Rect(container.RenderSize));
                if (orientation == Orientation.Vertical ? position.Y >= bounds.Top && position.Y <= bounds.Bottom
                                                        : position.X >= bounds.Left && position.X <= bounds.Right)
                    return container;
            }

            return null;
        }
    }
}
