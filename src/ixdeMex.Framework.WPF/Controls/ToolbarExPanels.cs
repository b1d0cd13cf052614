/*
 * Overrides WPF's toolbar overflow panel to stack overflow items top to bottom at the full
 * arranged width. Each item is given at least 41 units of height. The measured width comes from
 * the base panel, and the height is the sum of the per-item heights. ToolbarPanel is a plain
 * ToolBarPanel subclass.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Arranges ToolBar overflow items vertically.
    /// </summary>
    public class ToolBarOverflowPanel : System.Windows.Controls.Primitives.ToolBarOverflowPanel
    {
        public ToolBarOverflowPanel()
        {
            _MinItemHeight = 41d;
        }

        private Toolbar ToolBar => TemplatedParent as Toolbar;

        private ToolbarPanel ToolBarPanel => ToolBar?.ToolbarPanel;

        protected override UIElementCollection CreateUIElementCollection(FrameworkElement logicalParent)
        {
            // When the panel is generated from a template, children get no logical parent from it.
            // Otherwise the given logical parent is used.
            return new UIElementCollection(this, TemplatedParent is null ? logicalParent : null);
        }

        private double _MinItemHeight;

        /// <summary>
        /// Example: items wanting 30 and 50 give a height of 41 + 50 = 91.
        /// </summary>
        protected override Size MeasureOverride(Size constraint)
        {
            var size = base.MeasureOverride(constraint);
            double h = 0d;

            foreach (UIElement each in InternalChildren)
            {
                h += Math.Max(each.DesiredSize.Height, _MinItemHeight);
            }

            return new Size(size.Width, h);
        }

        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            double y = 0d;

            foreach (UIElement each in InternalChildren)
            {
                // Collapsed items are skipped and take no vertical space.
                if (each.Visibility != Visibility.Collapsed)
                {
                    double h = Math.Max(each.DesiredSize.Height, _MinItemHeight);

                    each.Arrange(new Rect(0d, y, arrangeBounds.Width, h));
                    y += h;
                }
            }

            // Claims the full bounds it was given.
            return arrangeBounds;
        }
    }

    public class ToolbarPanel : ToolBarPanel
    {
        public ToolbarPanel() : base()
        {
        }
    }
}
