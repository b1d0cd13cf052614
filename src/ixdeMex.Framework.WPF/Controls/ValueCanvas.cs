/*
 * Lays out children in proportion to numeric values. The panel's TopValue/BottomValue and
 * LeftValue/RightValue set a value range for each axis, and each child's attached item values are
 * mapped linearly into the panel's pixel size. An axis whose panel range has a NaN end is skipped,
 * so children fill that axis. A change to an item top or bottom value requests a new arrange
 * through a callback that finds the enclosing ValueCanvas, while item left and right values do so
 * through AffectsParentArrange metadata.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ValueCanvas : Panel
    {
        public ValueCanvas()
        {
            
        }

        /// <summary>
        /// NaN by default; the vertical mapping only runs once both TopValue and BottomValue are
        /// numbers.
        /// </summary>
        public static readonly DependencyProperty TopValueProperty =
            DependencyProperty.Register("TopValue", typeof(double), typeof(ValueCanvas), new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsArrange));

        public double TopValue
        {
            get { return (double)GetValue(TopValueProperty); }
            set { SetValue(TopValueProperty, value); }
        }

        public static readonly DependencyProperty BottomValueProperty =
            DependencyProperty.Register("BottomValue", typeof(double), typeof(ValueCanvas), new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsArrange));

        public double BottomValue
        {
            get { return (double)GetValue(BottomValueProperty); }
            set { SetValue(BottomValueProperty, value); }
        }

        public static readonly DependencyProperty LeftValueProperty =
            DependencyProperty.Register("LeftValue", typeof(double), typeof(ValueCanvas), new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsArrange));

        public double LeftValue
        {
            get { return (double)GetValue(LeftValueProperty); }
            set { SetValue(LeftValueProperty, value); }
        }

        public static readonly DependencyProperty RightValueProperty =
            DependencyProperty.Register("RightValue", typeof(double), typeof(ValueCanvas), new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsArrange));

        public double RightValue
        {
            get { return (double)GetValue(RightValueProperty); }
            set { SetValue(RightValueProperty, value); }
        }

        public static double GetItemTopValue(UIElement element)
        {
            return (double)element.GetValue(ItemTopValueProperty);
        }

        public static void SetItemTopValue(UIElement element, double value)
        {
            element.SetValue(ItemTopValueProperty, value);
        }

        public static readonly DependencyProperty ItemTopValueProperty =
            DependencyProperty.RegisterAttached("ItemTopValue", typeof(double), typeof(ValueCanvas),
                new FrameworkPropertyMetadata(double.NaN, OnItemValueChanged));

        public static double GetItemBottomValue(UIElement element)
        {
            return (double)element.GetValue(ItemBottomValueProperty);
        }

        public static void SetItemBottomValue(UIElement element, double value)
        {
            element.SetValue(ItemBottomValueProperty, value);
        }

        public static readonly DependencyProperty ItemBottomValueProperty =
            DependencyProperty.RegisterAttached("ItemBottomValue", typeof(double), typeof(ValueCanvas),
                new FrameworkPropertyMetadata(double.NaN, OnItemValueChanged));

        public static double GetItemLeftValue(UIElement element)
        {
            return (double)element.GetValue(ItemLeftValueProperty);
        }

        public static void SetItemLeftValue(UIElement element, double value)
        {
            element.SetValue(ItemLeftValueProperty, value);
        }

        public static readonly DependencyProperty ItemLeftValueProperty =
            DependencyProperty.RegisterAttached("ItemLeftValue", typeof(double), typeof(ValueCanvas),
                new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsParentArrange));


        public static double GetItemRightValue(UIElement element)
        {
            return (double)element.GetValue(ItemRightValueProperty);
        }

        public static void SetItemRightValue(UIElement element, double value)
        {
            element.SetValue(ItemRightValueProperty, value);
        }

        public static readonly DependencyProperty ItemRightValueProperty =
            DependencyProperty.RegisterAttached("ItemRightValue", typeof(double), typeof(ValueCanvas),
                new FrameworkPropertyMetadata(double.NaN, FrameworkPropertyMetadataOptions.AffectsParentArrange));

        /// <summary>
        /// Finds the enclosing ValueCanvas and invalidates its arrange. A change on an object that
        /// is not a UIElement, or that has no such ancestor, is ignored.
        /// </summary>
        private static void OnItemValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is UIElement element)
            {
                var parent = element.FindParent<ValueCanvas>();

                if (parent != null) parent.InvalidateArrange();
            }
        }

        protected override Size MeasureOverride(Size availableSize)
        {
            // Children get infinite room so each reports its natural size, but ArrangeOverride
            // never reads that size. Returning the default size (0,0) means the panel asks its
            // parent for no space.
            var newAvailableSize = new Size(double.PositiveInfinity, double.PositiveInfinity);

            var children = InternalChildren.OfType<UIElement>();

            foreach (var element in children) element.Measure(newAvailableSize);

            return default;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            // With a zero width or height, no child is arranged during this pass.
            if (finalSize.Width == 0 || finalSize.Height == 0) return finalSize;

            foreach (var element in InternalChildren.OfType<UIElement>())
            {
                // These defaults cover the whole panel, so an axis with no usable range leaves the
                // child stretched across it.
                var left = 0.0;
                var top = 0.0;
                var width = finalSize.Width;
                var height = finalSize.Height;

                if (double.IsNaN(TopValue) == false && double.IsNaN(BottomValue) == false)
                {
                    var itemTopValue = GetItemTopValue(element);
                    var itemBottomValue = GetItemBottomValue(element);

                    var totalSpan = BottomValue - TopValue;

                    // Item values become fractions of the panel's span. Example: TopValue 0,
                    // BottomValue 100, height 200, item top 25 and bottom 75 give fractions 0.25
                    // and 0.75, so top is 50 and height is 150 - 50 = 100. Values outside the
                    // range give fractions below 0 or above 1 and place the child outside the
                    // panel.
                    var topPct = (itemTopValue - TopValue) / totalSpan;
                    var bottomPct = (itemBottomValue - TopValue) / totalSpan;

                    // A NaN item top leaves the child at the top edge. A NaN item bottom keeps the
                    // height that runs from the computed top to the panel's bottom, which is 150
                    // in the example when only the item top of 25 is set.
                    if (double.IsNaN(topPct) == false) { top = finalSize.Height * topPct; height = finalSize.Height - top; }

                    // Height is measured from the computed top, so an item bottom value above its
                    // top value gives a negative height, which is clamped to zero when arranging.
                    if (double.IsNaN(bottomPct) == false) height = finalSize.Height * bottomPct - top;
                }

                if (double.IsNaN(LeftValue) == false && double.IsNaN(RightValue) == false)
                {
                    var itemLeftValue = GetItemLeftValue(element);
                    var itemRightValue = GetItemRightValue(element);

                    var totalSpan = RightValue - LeftValue;

                    // Same mapping horizontally. Example: LeftValue 10, RightValue 20, width 300,
                    // item left 12 and right 15 give left 60 and width 150 - 60 = 90.
                    var leftPct = (itemLeftValue - LeftValue) / totalSpan;
                    var rightPct = (itemRightValue - LeftValue) / totalSpan;

                    if (double.IsNaN(leftPct) == false) { left = finalSize.Width * leftPct; width = finalSize.Width - left; }

                    if (double.IsNaN(rightPct) == false) width = finalSize.Width * rightPct - left;
                }

                // Negative sizes are clamped to zero because Rect rejects them.
                element.Arrange(new Rect(left, top, Math.Max(0.0, width), Math.Max(0.0, height)));
            }

            return finalSize;
        }

        /// <summary>
        /// Clips to the rendered bounds only when ClipToBounds is set; otherwise children mapped
        /// outside the range stay visible beyond the panel.
        /// </summary>
        protected override Geometry GetLayoutClip(Size layoutSlotSize)
        {
            return ClipToBounds ? new RectangleGeometry(new Rect(RenderSize)) : null;
        }
    }
}
