/*
 * Builds frozen geometries from point lists or arc parameters and draws them on a DrawingContext.
 * The class is static, but its methods take the context as an ordinary first parameter rather than
 * as an extension receiver, so they are called through the class name. DrawLine with a color
 * string resolves the brush through BrushUtility and then hands off to the brush overload. The
 * angle-based DrawArc overloads reduce to the point-based one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Media
{
    public static class DrawingContextExtensions
    {
        /// <summary>
        /// Starts a filled, closed figure at the first point and adds a stroked straight line to
        /// each following point, so the last point is joined back to the first. An empty array
        /// yields an empty geometry.
        /// </summary>
        public static StreamGeometry CreateStreamGeometry(DrawingContext context, params Point[] points)
        {
            var Geometry = new StreamGeometry();

            using (var GeometryContext = Geometry.Open())
            {
                var LastIndex = points.Count() - 1;

                for (var i = 0; i <= LastIndex; i++)
                {
                    if (i == 0)
                    {
                        GeometryContext.BeginFigure(points[i], true, true);
                    }
                    else
                    {
                        GeometryContext.LineTo(points[i], true, true);
                    }
                }
            }

            Geometry.Freeze();

            return Geometry;
        }

        public static void DrawGeometry(DrawingContext context, Brush brush, Pen pen, params Point[] points)
        {
            var Geometry = CreateStreamGeometry(context, points);

            context.DrawGeometry(brush, pen, Geometry);
        }

        /// <summary>
        /// A color that cannot be parsed gives a null brush, which is passed on unchanged to the
        /// brush overload.
        /// </summary>
        public static void DrawLine(DrawingContext context, IEnumerable<Point> points, string color, double thickness)
        {
            if (points.Count() < 2)
            {
                return;
            }

            var Brush = BrushUtility.BrushFromColor(color);

            DrawLine(context, points, Brush, thickness);
        }

        /// <summary>
        /// Thickness is checked before the point count, so a zero thickness throws even when there
        /// are fewer than two points. The figure is open and unfilled, so only the pen is drawn.
        /// points is enumerated several times, so a lazily computed sequence is evaluated more than
        /// once.
        /// </summary>
        public static void DrawLine(DrawingContext context, IEnumerable<Point> points, Brush brush, double thickness)
        {
            if (thickness <= 0)
            {
                throw new ArgumentException("cannot be zero or negative", nameof(thickness));
            }

            if (points.Count() < 2)
            {
                return;
            }

            var FirstPoint = points.First();
            var StartPoint = new Point(FirstPoint.X, FirstPoint.Y); // Copy by value
            var SubsequentPoints = points.Skip(1).ToList();

            var Geometry = new StreamGeometry();

            using (var GeometryContext = Geometry.Open())
            {
                GeometryContext.BeginFigure(StartPoint, false, false);
                GeometryContext.PolyLineTo(SubsequentPoints, true, true);
            }

            Geometry.Freeze();

            context.DrawGeometry(null, new Pen(brush, thickness), Geometry);
        }

        public static void DrawArc(DrawingContext dc, Brush brush, Pen pen, Point start, Point end, SweepDirection direction, double radiusX, double radiusY)
        {
            var PathGeometry = new PathGeometry();

            var Figure = new PathFigure();
            PathGeometry.Figures.Add(Figure);

            Figure.StartPoint = start;
            // With rotation 0 and isLargeArc false, WPF takes the arc shorter than 180 degrees of
            // the ellipse through start and end; the final true makes the segment stroked.
            Figure.Segments.Add(new ArcSegment(end, new Size(radiusX, radiusY), 0, false, direction, true));

            dc.DrawGeometry(brush, pen, PathGeometry);
        }

        /// <summary>
        /// Angles are in degrees from the positive X axis. The Y offset is negated because WPF's Y
        /// grows downward, so positive angles turn upward on screen. Example: center (50,50),
        /// startAngle 90 and radiusY 20 give a start point of (50,30).
        /// </summary>
        public static void DrawArc(DrawingContext dc, Brush brush, Pen pen, Point position, double startAngle, double endAngle, SweepDirection direction, double radiusX, double radiusY)
        {
            var AngleInRadianStart = startAngle / 180.0 * Math.PI;
            var AngleInRadianEnd = endAngle / 180.0 * Math.PI;

            var Start = position + new Vector(Math.Cos(AngleInRadianStart) * radiusX, -Math.Sin(AngleInRadianStart) * radiusY);
            var End = position + new Vector(Math.Cos(AngleInRadianEnd) * radiusX, -Math.Sin(AngleInRadianEnd) * radiusY);

            DrawArc(dc, brush, pen, Start, End, direction, radiusX, radiusY);
        }

        /// <summary>
        /// Uses a counterclockwise sweep.
        /// </summary>
        public static void DrawArc(DrawingContext dc, Brush brush, Pen pen, Point position, double startAngle, double endAngle, double radiusX, double radiusY)
        {
            DrawArc(dc, brush, pen, position, startAngle, endAngle, SweepDirection.Counterclockwise, radiusX, radiusY);
        }
    }
}
