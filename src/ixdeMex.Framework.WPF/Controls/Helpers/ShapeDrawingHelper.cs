/*
 * Draws small symbol shapes (circle, square, four triangles and a diamond) into a DrawingContext
 * with a given brush and pen. DrawShape wraps its arguments in a ShapeContext, which derives
 * integer layout measures from the rounded pen thickness, and dispatches to a per-shape method
 * that builds points from those measures. Polygons are drawn as frozen StreamGeometry figures;
 * ellipses and rectangles go directly to the context.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{

    /// <summary>
    /// Helper utility for ShapeDrawing
    /// </summary>
    public sealed class ShapeDrawingHelper
    {

        private ShapeDrawingHelper()
        {
        }

        /// <summary>
        /// Draw shape (for symbol)
        /// </summary>
        /// <param name="context">Drawing context</param>
        /// <param name="shape">Shape</param>
        /// <param name="width">Symbol's width</param>
        /// <param name="height">Symbol's height</param>
        /// <param name="brush">Symbol's brush</param>
        /// <param name="pen">Symbol's pen</param>
        /// <remarks>Based on Symbology.NET</remarks>
        public static void DrawShape(DrawingContext context, DrawingShape shape, int width, int height, Brush brush, Pen pen)
        {
            // ShapeContext takes height before width. A shape value not handled by the switch
            // draws nothing.
            var dc = new ShapeContext(context, height, width, brush, pen);
            var shapeType = shape;
            switch (shapeType)
            {
                case DrawingShape.Circle:
                    {
                        DrawCircle(dc);
                        break;
                    }

                case DrawingShape.Square:
                    {
                        DrawSquare(dc);
                        break;
                    }

                case DrawingShape.TriangleUp:
                    {
                        DrawTriangleUp(dc);
                        break;
                    }

                case DrawingShape.TriangleDown:
                    {
                        DrawTriangleDown(dc);
                        break;
                    }

                case DrawingShape.TriangleLeft:
                    {
                        DrawTriangleLeft(dc);
                        break;
                    }

                case DrawingShape.TriangleRight:
                    {
                        DrawTriangleRight(dc);
                        break;
                    }

                case DrawingShape.Diamond:
                    {
                        DrawDiamond(dc);
                        break;
                    }
            }
        }

        private static void DrawCircle(ShapeContext shape)
        {
            // With width 10 and a pen of thickness 3, the center is (8,8) and both radii are 12 /
            // 2 = 6.
            shape.DrawEllipse(shape.GetCenter(), shape.WidthWithStrokeMinusDoubleOffset / 2d, (shape.HeightWithStrokeMinusDoubleOffset / 2d));
        }

        private static void DrawSquare(ShapeContext shape)
        {
            // With width 10 and pen thickness 3, the rectangle is (2,2,12,12). Its edges at 2 and
            // 14 plus half the stroke on each side stay inside the 16-unit box.
            var r = new Rect(shape.StrokeOffset, shape.StrokeOffset, shape.WidthWithStrokeMinusDoubleOffset, shape.HeightWithStrokeMinusDoubleOffset);
            shape.DrawRectangle(r);
        }

        private static void DrawTriangleUp(ShapeContext shape)
        {
            // Base corners sit along the inset bottom edge, and the apex is at the top middle.
            var p1 = new Point(shape.StrokeOffset, shape.HeightWithStrokeMinusOffset);
            var p2 = new Point(shape.WidthWithStroke / 2d, shape.StrokeOffset);
            var p3 = new Point(shape.WidthWithStrokeMinusOffset, shape.HeightWithStrokeMinusOffset);
            shape.DrawGeometry(p1, p2, p3);
        }

        private static void DrawTriangleDown(ShapeContext shape)
        {
            // The mirror of the up triangle: base along the inset top edge, apex at the bottom
            // middle.
            var p1 = new Point(shape.StrokeOffset, shape.StrokeOffset);
            var p2 = new Point(shape.WidthWithStroke / 2d, shape.HeightWithStrokeMinusOffset);
            var p3 = new Point(shape.WidthWithStrokeMinusOffset, shape.StrokeOffset);
            shape.DrawGeometry(p1, p2, p3);
        }

        private static void DrawTriangleRight(ShapeContext shape)
        {
            // Base along the inset left edge, apex at the right middle.
            var p1 = new Point(shape.StrokeOffset, shape.StrokeOffset);
            var p2 = new Point(shape.WidthWithStrokeMinusOffset, shape.HeightWithStroke / 2d);
            var p3 = new Point(shape.StrokeOffset, shape.HeightWithStrokeMinusOffset);
            shape.DrawGeometry(p1, p2, p3);
        }

        private static void DrawTriangleLeft(ShapeContext shape)
        {
            // Base along the inset right edge, apex at the left middle.
            var p1 = new Point(shape.WidthWithStrokeMinusOffset, shape.StrokeOffset);
            var p2 = new Point(shape.StrokeOffset, shape.HeightWithStroke / 2d);
            var p3 = new Point(shape.WidthWithStrokeMinusOffset, shape.HeightWithStrokeMinusOffset);
            shape.DrawGeometry(p1, p2, p3);
        }

        private static void DrawDiamond(ShapeContext shape)
        {
            // Points go clockwise from the left-edge midpoint through the top, right and bottom
            // midpoints.
            var p1 = new Point(shape.StrokeOffset, shape.HeightWithStroke / 2d);
            var p2 = new Point(shape.WidthWithStroke / 2d, shape.StrokeOffset);
            var p3 = new Point(shape.WidthWithStrokeMinusOffset, shape.HeightWithStroke / 2d);
            var p4 = new Point(shape.WidthWithStroke / 2d, shape.HeightWithStrokeMinusOffset);
            shape.DrawGeometry(p1, p2, p3, p4);
        }

        /// <summary>
        /// Helper class for shape drawing
        /// </summary>
        private class ShapeContext
        {
            /// <summary>
            /// Holds the drawing arguments unchanged and derives every measure on demand from
            /// Width, Height and the pen.
            /// </summary>
            public DrawingContext Context { get; }

            public int Height { get; }

            public int Width { get; }

            public Brush Brush { get; }

            public Pen Pen { get; }

            public ShapeContext(DrawingContext context, int height, int width, Brush brush, Pen pen)
            {
                Context = context;
                Height = height;
                Width = width;
                Brush = brush;
                Pen = pen;
            }

            public int StrokeThickness
            {
                get {
                    // A null pen or a non-positive thickness counts as no stroke; otherwise the
                    // thickness is rounded to an integer, so anything below 0.5 also becomes 0.
                    return Pen is object && Pen.Thickness > 0d ? (int)Math.Round(Pen.Thickness) : 0;
                }
            }

            public bool HasStroke
            {
                get {
                    return StrokeThickness > 0;
                }
            }

            public int StrokeOffset
            {
                get {
                    // Half the stroke, rounded, e.g. a thickness of 3 gives round(1.5) = 2.
                    return (int)Math.Round(StrokeThickness / 2d);
                }
            }

            public int HeightWithStroke
            {
                get {
                    // The drawing box grows by twice the stroke thickness, e.g. height 10 with
                    // thickness 3 gives 16.
                    return Height + StrokeThickness * 2;
                }
            }

            public int WidthWithStroke
            {
                get {
                    return Width + StrokeThickness * 2;
                }
            }

            public int HeightWithStrokeMinusDoubleOffset
            {
                get {
                    // The box less an offset on each side, e.g. 16 - 2 * 2 = 12.
                    return HeightWithStroke - StrokeOffset * 2;
                }
            }

            public int WidthWithStrokeMinusDoubleOffset
            {
                get {
                    return WidthWithStroke - StrokeOffset * 2;
                }
            }

            public int HeightWithStrokeMinusOffset
            {
                get {
                    // Coordinate of the far edge inset by one offset, e.g. 16 - 2 = 14.
                    return HeightWithStroke - StrokeOffset;
                }
            }

            public int WidthWithStrokeMinusOffset
            {
                get {
                    return WidthWithStroke - StrokeOffset;
                }
            }

            public Point GetCenter()
            {
                // The center of the enlarged box, not of the bare Width and Height.
                return new Point(WidthWithStroke / 2d, HeightWithStroke / 2d);
            }

            public StreamGeometry GetStreamGeometry(params Point[] points)
            {
                var geometry = new StreamGeometry();
                using (var ctx = geometry.Open())
                {
                    // The first point opens a filled, closed figure, and each later point adds a
                    // stroked line, so the closing edge back to the start is implied. An empty
                    // array yields an empty geometry.
                    for (var i = 0; i <= points.Count() - 1; i += 1)
                    {
                        if (i == 0)
                        {
                            ctx.BeginFigure(points[i], true, true);
                        }
                        else
                        {
                            ctx.LineTo(points[i], true, true);
                        }
                    }
                }

                // Freezing makes the geometry read-only before it is handed to the drawing
                // context.
                geometry.Freeze();
                return geometry;
            }

            public void DrawEllipse(Point center, double radiusX, double radiusY)
            {
                Context.DrawEllipse(Brush, Pen, center, radiusX, radiusY);
            }

            public void DrawRectangle(Rect r)
            {
                Context.DrawRectangle(Brush, Pen, r);
            }

            public void DrawGeometry(params Point[] points)
            {
                var g = GetStreamGeometry(points);
                Context.DrawGeometry(Brush, Pen, g);
            }
        }
    }

}
