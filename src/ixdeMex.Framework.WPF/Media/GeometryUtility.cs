/*
 * Builds frozen stream geometries for polylines and for separate line segments. It also computes
 * the matrix that scales and moves a geometry into an available size for a given Stretch mode,
 * leaving half the stroke as room on each side. GetStretchMatrix gets the scale factors and offset
 * from GetStretchMetrics, then scales about the geometry's top-left corner before applying the
 * offset.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Media
{
    public sealed class GeometryUtility
    {
        public GeometryUtility()
        {
        }


        /// <summary>
        /// Returns null when subsequentPoints is null or empty; otherwise returns an open, unfilled
        /// polyline from firstPoint through each point in order.
        /// </summary>
        public static Geometry CreateLineGeometry(Point firstPoint, IList<Point> subsequentPoints)
        {
            if (subsequentPoints is object && subsequentPoints.Count >= 1)
            {
                var Geometry = new StreamGeometry();

                using (var Context = Geometry.Open())
                {
                    Context.BeginFigure(firstPoint, false, false);
                    Context.PolyLineTo(subsequentPoints, true, true);
                }

                Geometry.Freeze();

                return Geometry;
            }

            return null;
        }

        /// <summary>
        /// Pairs the points as (0,1), (2,3) and so on, each pair forming its own open figure; with
        /// an odd count the last point has no partner and is not drawn. Null or fewer than two
        /// points give null.
        /// </summary>
        public static Geometry CreateLineSegmentGeometry(IList<Point> points)
        {
            if (points is object && points.Count >= 2)
            {
                var Geometry = new StreamGeometry();

                using (var Context = Geometry.Open())
                {
                    var LastIndex = points.Count - 1;

                    for (int i = 0, loopTo = LastIndex; i < loopTo; i += 2)
                    {
                        Context.BeginFigure(points[i], false, false);
                        Context.LineTo(points[i + 1], true, false);
                    }
                }

                Geometry.Freeze();

                return Geometry;
            }

            return null;
        }

        /// <summary>
        /// Example: bounds at (5,5) with a 10-unit stroke give dX = 0, so after scaling about (5,5)
        /// the left edge stays at x = 5, half the stroke in from the edge.
        /// </summary>
        public static Matrix GetStretchMatrix(Stretch mode, double strokeThickness, Size availableSize, Rect geometryBounds)
        {
            if (mode == Stretch.None)
            {
                return Matrix.Identity;
            }

            GetStretchMetrics(mode, strokeThickness, availableSize, geometryBounds, out double xScale, out double yScale, out double dX, out double dY, out var stretchedSize);

            var StretchMatrix = Matrix.Identity;

            StretchMatrix.ScaleAt(xScale, yScale, geometryBounds.Location.X, geometryBounds.Location.Y);
            StretchMatrix.Translate(dX, dY);

            return StretchMatrix;
        }

        /// <summary>
        /// The scales start as the space left after the stroke, clamped at zero, and are then
        /// divided by the bounds size. Example: available 110 by 60, stroke 10 and bounds 50 by 50
        /// give xScale 2 and yScale 1. Uniform takes the smaller (1) and UniformToFill the larger
        /// (2), while Fill keeps both. Empty bounds give scale 1 and zero offset.
        /// </summary>
        private static void GetStretchMetrics(Stretch mode, double strokeThickness, Size availableSize, Rect geometryBounds, out double xScale, out double yScale, out double dX, out double dY, out Size stretchedSize)
        {
            if (!geometryBounds.IsEmpty)
            {
                var Padding = strokeThickness / 2;

                bool ShouldScaleToFit = false;

                xScale = Math.Max(availableSize.Width - strokeThickness, 0d);
                yScale = Math.Max(availableSize.Height - strokeThickness, 0d);

                dX = Padding - geometryBounds.Left;
                dY = Padding - geometryBounds.Top;

                // A zero width never reaches the division; it keeps scale 1 on that axis and marks
                // ShouldScaleToFit.
                if (geometryBounds.Width > xScale * double.Epsilon)
                {
                    xScale = xScale / geometryBounds.Width;
                }
                else
                {
                    xScale = 1d;

                    if (geometryBounds.Width == 0d)
                    {
                        ShouldScaleToFit = true;
                    }
                }

                if (geometryBounds.Height > yScale * double.Epsilon)
                {
                    yScale = yScale / geometryBounds.Height;
                }
                else
                {
                    yScale = 1d;

                    if (geometryBounds.Height == 0d)
                    {
                        ShouldScaleToFit = true;
                    }
                }

                // The axes are matched only when both bounds are non-zero. Uniform takes the
                // smaller factor; any other mode besides Fill takes the larger one.
                if (mode != Stretch.Fill && !ShouldScaleToFit)
                {
                    if (mode == Stretch.Uniform)
                    {
                        if (yScale > xScale)
                        {
                            yScale = xScale;
                        }
                        else
                        {
                            xScale = yScale;
                        }
                    }
                    else if (xScale > yScale)
                    {
                        yScale = xScale;
                    }
                    else
                    {
                        xScale = yScale;
                    }
                }

                // Adds the full stroke back onto the scaled bounds.
                stretchedSize = new Size(geometryBounds.Width * xScale + strokeThickness, geometryBounds.Height * yScale + strokeThickness);
            }
            else
            {
                yScale = 1d;
                xScale = 1d;
                dY = 0d;
                dX = 0d;
                stretchedSize = new Size(0d, 0d);
            }
        }
    }
}
