/*
 * Draws a speech-balloon shape: a rectangular body, rounded when Radius is positive, with a
 * triangular arrow on its left edge, both painted with Fill. Every property is AffectsRender, so
 * any change re-runs OnRender. The body is rebuilt from ActualWidth and ActualHeight on each pass.
 * The arrow is cached in _ArrowGeometry, and only the three arrow properties reset that cache
 * through their change callbacks. OnRender then rebuilds the arrow lazily on the next pass.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Shapes;

namespace ixdeMex.Framework.WPF.Controls
{
    public class Balloon : FrameworkElement
    {
        /// <summary>
        /// Reuses the Shape.Fill property through AddOwner, with a null default; while Fill is null
        /// OnRender draws nothing at all.
        /// </summary>
        public static readonly DependencyProperty FillProperty = Shape.FillProperty.AddOwner(
typeof(Balloon), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public Brush Fill
        {
            get
            {
                return (Brush)GetValue(FillProperty);
            }
            set
            {
                SetValue(FillProperty, value);
            }
        }

        /// <summary>
        /// Default 3; used for both corner radii of the body, and a value of 0 or below gives
        /// square corners.
        /// </summary>
        public static readonly DependencyProperty RadiusProperty = DependencyProperty.Register("Radius", typeof(double), typeof(Balloon),
                                                                                               new FrameworkPropertyMetadata(3.0, FrameworkPropertyMetadataOptions.AffectsRender));
        public double Radius
        {
            get
            {
                return (double)GetValue(RadiusProperty);
            }
            set
            {
                SetValue(RadiusProperty, value);
            }
        }

        /// <summary>
        /// Horizontal extent of the arrow and also the left inset of the body; the change callback
        /// drops the cached arrow so its new width is used on the next render.
        /// </summary>
        public static readonly DependencyProperty ArrowWidthProperty = DependencyProperty.Register("ArrowWidth", typeof(double), typeof(Balloon),
                                                                                                   new FrameworkPropertyMetadata(10.0, FrameworkPropertyMetadataOptions.AffectsRender,
                                                                                                                                 (sender, e) => ((Balloon)sender).ResetArrowGeometry()));
        public double ArrowWidth
        {
            get
            {
                return (double)GetValue(ArrowWidthProperty);
            }
            set
            {
                SetValue(ArrowWidthProperty, value);
            }
        }

        /// <summary>
        /// Vertical span of the arrow's base edge at x = ArrowWidth; changing it drops the cached
        /// arrow.
        /// </summary>
        public static readonly DependencyProperty ArrowHeightProperty = DependencyProperty.Register("ArrowHeight", typeof(double), typeof(Balloon),
                                                                                                    new FrameworkPropertyMetadata(20.0, FrameworkPropertyMetadataOptions.AffectsRender,
                                                                                                                                  (sender, e) => ((Balloon)sender).ResetArrowGeometry()));
        public double ArrowHeight
        {
            get
            {
                return (double)GetValue(ArrowHeightProperty);
            }
            set
            {
                SetValue(ArrowHeightProperty, value);
            }
        }

        /// <summary>
        /// Distance from the top edge down to the arrow's upper base corner, so it moves the arrow
        /// down the left side without changing its shape.
        /// </summary>
        public static readonly DependencyProperty ArrowOffsetProperty = DependencyProperty.Register("ArrowOffset", typeof(double), typeof(Balloon),
                                                                                                     new FrameworkPropertyMetadata(10.0, FrameworkPropertyMetadataOptions.AffectsRender,
                                                                                                                                   (sender, e) => ((Balloon)sender).ResetArrowGeometry()));
        public double ArrowOffset
        {
            get
            {
                return (double)GetValue(ArrowOffsetProperty);
            }
            set
            {
                SetValue(ArrowOffsetProperty, value);
            }
        }

        /// <summary>
        /// Frozen arrow geometry shared by successive renders; null means it must be rebuilt. It
        /// depends only on the arrow properties, so a size change leaves it valid.
        /// </summary>
        private Geometry _ArrowGeometry;

        protected override void OnRender(DrawingContext drawingContext)
        {
            // With no brush neither body nor arrow is drawn, and the cached arrow is not built.
            if (Fill is not null)
            {
                // The body starts where the arrow ends: ActualWidth 100 with ArrowWidth 10 gives a
                // body from x=10, 90 wide. A width below ArrowWidth gives an empty body, because Rect
                // rejects a negative width.
                var bodyRect = new Rect(ArrowWidth, 0, System.Math.Max(0d, ActualWidth - ArrowWidth), ActualHeight);
                if (Radius > 0.0d)
                {
                    drawingContext.DrawRoundedRectangle(Fill, null, bodyRect, Radius, Radius);
                }
                else
                {
                    drawingContext.DrawRectangle(Fill, null, bodyRect);
                }

                // Builds the arrow on the first render after construction or after an arrow
                // property changed.
                if (_ArrowGeometry is null)
                {
                    _ArrowGeometry = CreateArrowGeometry();
                }

                drawingContext.DrawGeometry(Fill, null, _ArrowGeometry);
            }
        }

        private void ResetArrowGeometry()
        {
            _ArrowGeometry = null;
        }

        /// <summary>
        /// Builds a closed, filled triangle: with the defaults (width 10, height 20, offset 10) the
        /// tip is at (0, 20) and the base runs from (10, 10) to (10, 30), on the body's left edge.
        /// </summary>
        private Geometry CreateArrowGeometry()
        {
            var arrowstart = new Point(0, ArrowHeight / 2d + ArrowOffset);
            var arrowTopEnd = new Point(ArrowWidth, ArrowOffset);
            var arrowBottomEnd = new Point(ArrowWidth, ArrowHeight + ArrowOffset);

            var _CreateArrowGeometry = new StreamGeometry();
            using (var context = _CreateArrowGeometry.Open())
            {
                // The figure is filled and closed, so after the two PolyLineTo points the outline
                // returns to the tip without an explicit third segment.
                context.BeginFigure(arrowstart, true, true);
                var pc = new PointCollection() { arrowTopEnd, arrowBottomEnd };
                context.PolyLineTo(pc, true, true);
            }

            // Freezing makes the geometry immutable, so the one cached instance can be handed to
            // DrawGeometry on every render.
            _CreateArrowGeometry.Freeze();

            return _CreateArrowGeometry;
        }
    }
}
