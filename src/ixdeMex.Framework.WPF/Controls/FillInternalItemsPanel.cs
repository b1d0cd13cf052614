/*
 * Stacks its non-collapsed children vertically to fill the panel's height. The first and last
 * child get half-height slots, every child between them gets a full slot, and the slots add up to
 * the final height. The measure pass rebuilds the visible-item list that the arrange pass then
 * walks, so arrange relies on a preceding measure. Only the first and last child contribute to the
 * desired size.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{




    public class FillInternalItemsPanel : Panel
    {
        private readonly List<UIElement> _VisibleItems;

        public FillInternalItemsPanel()
        {
            _VisibleItems = new List<UIElement>();
        }

        /// <summary>
        /// Hidden children stay in the list and keep their slot; only Collapsed ones are dropped.
        /// </summary>
        private void UpdateComputedValues()
        {
            _VisibleItems.Clear();
            foreach (UIElement child in InternalChildren)
            {
                if (child.Visibility != Visibility.Collapsed)
                {
                    _VisibleItems.Add(child);
                }
            }
        }

        protected override Size MeasureOverride(Size constraint)
        {
            UpdateComputedValues();
            double desiredWidth = 0.0;
            double desiredHeight = 0.0;
            double x = 0.0;
            double y = 0.0;
            var enumerable = InternalChildren.Cast<UIElement>().Where(item => item.Visibility != Visibility.Collapsed);
            int count = 0;
            foreach (UIElement child in enumerable)
            {
                count = checked(count + 1);
                // Constrain each child to the available size.

                var childConstraint = new Size(System.Math.Max(0.0, constraint.Width - x), System.Math.Max(0.0, constraint.Height - y));
                child.Measure(childConstraint);
                // Middle children are measured but ignored. The desired width is the widest of the
                // first and last child, and the desired height is their summed heights; a single
                // visible child counts once.
                if (count == 1 || count == _VisibleItems.Count)
                {
                    desiredWidth = System.Math.Max(desiredWidth, x + child.DesiredSize.Width);
                    y = y + child.DesiredSize.Height;
                }
            }

            desiredWidth = System.Math.Max(desiredWidth, x);
            desiredHeight = System.Math.Max(desiredHeight, y);
            return new Size(desiredWidth, desiredHeight);
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            double x = 0.0;
            double y = 0.0;
            // The first and last visible child get half a cell each,
            // all others a full cell of the available height.

            int count = System.Math.Max(1, checked(_VisibleItems.Count - 1));
            // With 3 visible children and a height of 200, count is 2 and h is 100, so the slots
            // are 0–50, 50–150 and 150–200. A lone child gets h equal to the full height but is
            // then halved.
            double h = finalSize.Height / count;
            int i = 0;
            foreach (UIElement child in _VisibleItems)
            {
                i = checked(i + 1);
                var rc = new Rect(x, y, finalSize.Width, h);
                if (i == 1 || i == _VisibleItems.Count)
                {
                    rc.Height = rc.Height / 2;
                }

                child.Arrange(rc);
                y = y + rc.Height;
            }

            return finalSize;
        }
    }
}
