/*
 * Draws a filled tab outline behind one child, with convex top corners and concave flares at the
 * bottom corners that reach the full width along the bottom edge. Measure adds all four corner
 * radii plus padding to the child's size on each axis. Arrange rebuilds and caches the outline for
 * the arranged size and places the child inside it, and render fills that cached outline with
 * Background. Nothing is drawn before the first arrange, and a Background change repaints the
 * existing outline without rebuilding it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TabBorder : Decorator
    {
        /// <summary>
        /// Outline built by the most recent arrange pass for the arranged size; it is null until
        /// then, which makes OnRender skip drawing.
        /// </summary>
        private Geometry _CachedGeometry;
        public static readonly DependencyProperty BackgroundProperty;
        public static readonly DependencyProperty CornerRadiusProperty;
        public static readonly DependencyProperty PaddingProperty;

        /// <summary>
        /// Adds this type as an owner of Border's three properties with new metadata. Background
        /// only triggers a repaint, while CornerRadius (default 4 on every corner) and Padding
        /// (default zero) trigger a new measure, which leads to an arrange and a rebuilt outline.
        /// </summary>
        static TabBorder()
        {
            BackgroundProperty = Border.BackgroundProperty.AddOwner(typeof(TabBorder),
                new FrameworkPropertyMetadata((Brush)null, FrameworkPropertyMetadataOptions.AffectsRender));
            CornerRadiusProperty = Border.CornerRadiusProperty.AddOwner(typeof(TabBorder),
                new FrameworkPropertyMetadata((new CornerRadius(4.0)),
                    FrameworkPropertyMetadataOptions.AffectsMeasure));
            PaddingProperty = Border.PaddingProperty.AddOwner(typeof(TabBorder),
                new FrameworkPropertyMetadata((new Thickness()), FrameworkPropertyMetadataOptions.AffectsMeasure));
        }

        public TabBorder() : base()
        {
        }

        public Brush Background
        {
            get { return (Brush)GetValue(BackgroundProperty); }
            set { SetValue(BackgroundProperty, value); }
        }

        public CornerRadius CornerRadius
        {
            get { return (CornerRadius)GetValue(CornerRadiusProperty); }
            set { SetValue(CornerRadiusProperty, value); }
        }

        public Thickness Padding
        {
            get { return (Thickness)GetValue(PaddingProperty); }
            set { SetValue(PaddingProperty, value); }
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            // The outline is filled with no pen, so there is never a stroke.
            if ((_CachedGeometry != null) && (Background != null))
            {
                drawingContext.DrawGeometry(Background, null, _CachedGeometry);
            }

            base.OnRender(drawingContext);
        }

        protected override Size MeasureOverride(Size constraint)
        {
            Size desiredSize;
            // The radii of all four corners are summed, and that one total is added to both width
            // and height. Example: default radius 4 and padding 2 on every side with a 50x20 child
            // gives 16 + 4 extra per axis, so a desired size of 70x40.
            var cornerThickness = GetCornerRadiusThickness();
            var totalPadding = GetPaddingSize();

            if (Child != null)
            {
                // Clamped to zero when the constraint is smaller than the radii plus padding;
                // infinite constraints stay infinite.
                var innerConstraint = new Size(Math.Max(0.0, constraint.Width - cornerThickness - totalPadding.Width),
                    Math.Max(0.0, constraint.Height - cornerThickness - totalPadding.Height));
                Child.Measure(innerConstraint);

                var desiredInnerSize = Child.DesiredSize;
                desiredSize = new Size(desiredInnerSize.Width + cornerThickness + totalPadding.Width,
                    desiredInnerSize.Height + cornerThickness + totalPadding.Height);
            }
            else
            {
                desiredSize = new Size(cornerThickness + totalPadding.Width, cornerThickness + totalPadding.Height);
            }

            return desiredSize;
        }

        protected override Size ArrangeOverride(Size arrangeSize)
        {
            _CachedGeometry = GenerateGeometry(arrangeSize, CornerRadius);

            if (Child != null)
            {
                var cornerThickness = GetCornerRadiusThickness();
                var totalPadding = GetPaddingSize();

                // The child is offset by only the two left radii on both axes, while the width and
                // height subtract all four radii, so the space left on the right is TopRight plus
                // BottomRight plus Padding.Right. Example: radius 4 on every corner, no padding,
                // arranged at 100x40 gives the child rect (8, 8, 84, 24).
                double left = CornerRadius.BottomLeft + CornerRadius.TopLeft + Padding.Left;
                double top = CornerRadius.BottomLeft + CornerRadius.TopLeft + Padding.Top;
                double width = arrangeSize.Width - cornerThickness - Padding.Left - Padding.Right;
                double height = arrangeSize.Height - cornerThickness - Padding.Top - Padding.Bottom;

                // Clamping keeps an arranged size smaller than the radii plus padding from passing
                // a negative width or height to Rect, which rejects them.
                width = Math.Max(0.0, width);
                height = Math.Max(0.0, height);

                Child.Arrange(new Rect(left, top, width, height));
            }

            return arrangeSize;
        }

        private double GetCornerRadiusThickness()
        {
            var topThickness = CornerRadius.BottomLeft + CornerRadius.TopLeft + CornerRadius.TopRight +
                               CornerRadius.BottomRight;

            return topThickness;
        }

        private Size GetPaddingSize()
        {
            return new Size(Padding.Left + Padding.Right, Padding.Top + Padding.Bottom);
        }

        private StreamGeometry GenerateGeometry(Size targetSize, CornerRadius cornerRadius)
        {
            var geometry = new StreamGeometry();
            
            #region Generate Points

            // Points trace the outline clockwise from the bottom-left corner. Example: 100x30 with
            // radius 4 everywhere gives (0,30), (4,26), (4,4), (8,0), (92,0), (96,4), (96,26),
            // (100,30).
            var bottomLeftCornerArcStart = new Point(0.0, targetSize.Height);
            var bottomLeftCornerArcEnd = new Point(cornerRadius.BottomLeft, targetSize.Height - cornerRadius.BottomLeft);
            var topLeftCornerArcStart = new Point(cornerRadius.BottomLeft, 0 + cornerRadius.BottomLeft);
            var topLeftCornerArcEnd = new Point(cornerRadius.BottomLeft + cornerRadius.TopLeft, 0);

            var topRightCornerArcStart =
                new Point(targetSize.Width - cornerRadius.TopRight - cornerRadius.BottomRight, 0);
            var topRightCornerArcEnd = new Point(targetSize.Width - cornerRadius.BottomRight, cornerRadius.BottomRight);

            var bottomRightCornerArcStart = new Point(targetSize.Width - cornerRadius.BottomRight,
                targetSize.Height - cornerRadius.BottomRight);
            var bottomRightCornerArcEnd = new Point(targetSize.Width, targetSize.Height);

            #endregion

            using (var ctx = geometry.Open())
            {
                // The figure is filled and closed, so the last segment runs back along the bottom
                // edge from (width, height) to (0, height). Segments are not stroked because only
                // a fill is drawn, and the counterclockwise bottom arcs curve outward into the
                // flares.
                ctx.BeginFigure(bottomLeftCornerArcStart, true, true);

                ctx.ArcTo(bottomLeftCornerArcEnd,
                    new Size(cornerRadius.BottomLeft, cornerRadius.BottomLeft), 0.0, false,
                    SweepDirection.Counterclockwise, false, true);

                ctx.LineTo(topLeftCornerArcStart, false, true);

                ctx.ArcTo(topLeftCornerArcEnd, new Size(cornerRadius.TopLeft, cornerRadius.TopLeft), 0.0, false,
                    SweepDirection.Clockwise, false, true);

                ctx.LineTo(topRightCornerArcStart, false, true);

                ctx.ArcTo(topRightCornerArcEnd, new Size(cornerRadius.TopRight, cornerRadius.TopRight), 0.0, false,
                    SweepDirection.Clockwise, false, true);

                ctx.LineTo(bottomRightCornerArcStart, false, true);

                ctx.ArcTo(bottomRightCornerArcEnd,
                    new Size(cornerRadius.BottomRight, cornerRadius.BottomRight), 0.0, false,
                    SweepDirection.Counterclockwise, false, true);
            }

            // Freezing makes the geometry unmodifiable, so WPF can render it without tracking
            // changes.
            geometry.Freeze();

            return geometry;
        }
    }
}
