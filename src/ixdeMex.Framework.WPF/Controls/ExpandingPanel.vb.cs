/*
 * Lays out children in one row or column like a stack, but measures children marked with the
 * attached Expandable flag last, so they get only the space the other children left. Measuring
 * makes two passes over InternalChildren. Arranging places every child in child order, at its
 * desired length along the stacking axis and the full extent across it. Changing the flag on a
 * child whose visual parent is this panel starts a new measure.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
namespace ixdeMex.Framework.WPF.Controls
{
    public class ExpandingPanel : System.Windows.Controls.Panel
    {
        /// <summary>
        /// Attached flag, default false; its change callback re-measures the parent panel so the
        /// two-pass split is worked out again.
        /// </summary>
        public static readonly DependencyProperty ExpandableProperty = DependencyProperty.RegisterAttached("Expandable", typeof(bool), typeof(ExpandingPanel), new FrameworkPropertyMetadata(false, OnExpandableUpdated));
        /// <summary>
        /// Reuses StackPanel's Orientation property through AddOwner instead of registering a new
        /// one, and exposes it through the read-only static property below.
        /// </summary>
        private static DependencyProperty _OrientationProperty = StackPanel.OrientationProperty.AddOwner(typeof(ExpandingPanel));

        public ExpandingPanel() : base()
        {
        }
        public static bool GetExpandable(UIElement element)
        {
            if (element is null)
            {
                throw new ArgumentNullException(nameof(element));
            }
            return (bool)element.GetValue(ExpandableProperty);
        }

        public static void SetExpandable(UIElement element, bool expandable)
        {
            if (element is null)
            {
                throw new ArgumentNullException(nameof(element));
            }
            element.SetValue(ExpandableProperty, expandable);
        }

        private static void OnExpandableUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is UIElement c)
            {
                // Only the direct visual parent is checked, so a flag set on an element not yet in
                // the visual tree invalidates no panel.
                if (VisualTreeHelper.GetParent(c) is ExpandingPanel)
                {
                    ((ExpandingPanel)VisualTreeHelper.GetParent(c)).InvalidateMeasure();
                }
            }
        }
        public static DependencyProperty OrientationProperty
        {
            get
            {
                return _OrientationProperty;
            }
        }

        public Orientation Orientation
        {
            get
            {
                return (Orientation)GetValue(OrientationProperty);
            }
            set
            {
                SetValue(OrientationProperty, value);
            }
        }

        protected override Size MeasureOverride(Size availableSize)
        {
            double totalWidth = default, totalHeight = default;
            var expandableChildren = new List<UIElement>();
            // Size tracks the space still free along the stacking axis; the cross axis is reset to
            // the full available extent for each child.
            var Size = availableSize;
            foreach (UIElement child in InternalChildren)
            {
                if (GetExpandable(child))
                {
                    expandableChildren.Add(child);
                }
                else
                {
                    child.Measure(Size);
                    if (Orientation == Orientation.Vertical)
                    {
                        // Shrinks the remaining height by this child's desired height, clamped at
                        // zero. For example, 300 available with fixed children of 100 and 50
                        // leaves 150 for expandable children, while fixed children totalling 350
                        // leave 0.
                        Size = new Size(availableSize.Width, Math.Max(Size.Height - child.DesiredSize.Height, 0.0d));
                        totalWidth = Math.Max(totalWidth, child.DesiredSize.Width);
                        totalHeight += child.DesiredSize.Height;
                    }
                    else
                    {
                        Size = new Size(Math.Max(Size.Width - child.DesiredSize.Width, 0.0d), availableSize.Height);
                        totalWidth += child.DesiredSize.Width;
                        totalHeight = Math.Max(totalHeight, child.DesiredSize.Height);
                    }
                }
            }
            // Every expandable child is measured against the same leftover size, so each one may
            // claim all of it.
            foreach (var child in expandableChildren)
            {
                child.Measure(Size);
                if (Orientation == Orientation.Vertical)
                {
                    // Vertically, expandable heights are added to the total, so the panel requests
                    // their height.
                    totalWidth = Math.Max(totalWidth, child.DesiredSize.Width);
                    totalHeight += child.DesiredSize.Height;
                }
                else
                {
                    totalWidth += child.DesiredSize.Width;
                    totalHeight = Math.Max(totalHeight, child.DesiredSize.Height);
                }
            }
            return new Size(totalWidth, totalHeight);
        }
        protected override Size ArrangeOverride(Size finalSize)
        {
            double offset = default;
            // Arranging follows InternalChildren order, not measure order, so an expandable child
            // keeps its place among the fixed ones; each slot uses the DesiredSize from the last
            // measure.
            foreach (UIElement child in InternalChildren)
            {
                if (Orientation == Orientation.Vertical)
                {
                    child.Arrange(new Rect(0.0d, offset, finalSize.Width, child.DesiredSize.Height));
                    offset += child.DesiredSize.Height;
                }
                else
                {
                    child.Arrange(new Rect(offset, 0.0d, child.DesiredSize.Width, finalSize.Height));
                    offset += child.DesiredSize.Width;
                }
            }
            return finalSize;
        }
    }
}
