/*
 * Turns color strings and Color values into WPF brushes and pens, either solid or tiled pattern
 * brushes, and compares brushes by value. Parsing goes through BrushFromColor or GetColor, which
 * swallow conversion errors and report failure as null or as the caller's fallback. PenFromColor
 * and the string overload of CreatePatternBrush build on them. CreatePatternBrush maps each
 * handled PatternStyle to the solid, striped, checker, dot or hatch builder, and each of these
 * freezes what it creates when freeze is true. Frozen results cannot be changed afterwards and can
 * be shared across threads.
 */
using System;
using System.Windows;
using System.Windows.Media;
using ColorConverter = System.Windows.Media.ColorConverter;
using GradientStop = System.Windows.Media.GradientStop;
using ixdeMex.Framework.Core.Media;

namespace ixdeMex.Framework.WPF.Media
{

    /// <summary>
    /// Holds only static members; the private constructor keeps it from being instantiated.
    /// </summary>
    public sealed class BrushUtility
    {
		private BrushUtility()
		{
		}

		/// <summary>
		/// Parses hexColor with BrushConverter and freezes the result when freeze is true. Null or
		/// empty input, any conversion error, and a result that is not a SolidColorBrush all fall
		/// back to fallbackBrush, because the failing cast is caught too. The fallback is returned
		/// as given and is not frozen here; with no fallback the result is null.
		/// </summary>
		public static SolidColorBrush BrushFromColor(string hexColor, SolidColorBrush fallbackBrush = null, bool freeze = true)
        {
            SolidColorBrush Brush = null;

            if (!string.IsNullOrEmpty(hexColor))
            {
                try
                {
                    Brush = (SolidColorBrush)new BrushConverter().ConvertFrom(hexColor);

                    if (freeze)
                    {
                        Brush.Freeze();
                    }
                }
                catch
                {
                }
            }

            if (Brush is null)
            {
                Brush = fallbackBrush;
            }

            return Brush;
        }
        /// <summary>
        /// Builds the pen from BrushFromColor's result, so a parse failure with no fallback gives
        /// null rather than a pen without a brush. Brush and pen are frozen together or not at all,
        /// following freeze.
        /// </summary>
        public static Pen PenFromColor(string hexColor, double thickness, SolidColorBrush fallbackBrush = null, bool freeze = true)
        {
            var Brush = BrushFromColor(hexColor, fallbackBrush, freeze);

            if (Brush is null)
            {
                return null;
            }

            var Pen = new Pen(Brush, thickness);

            if (freeze)
            {
                Pen.Freeze();
            }

            return Pen;
        }

        /// <summary>
        /// Returns null instead of throwing when hex is null, empty or not understood by
        /// ColorConverter.
        /// </summary>
        public static Color? GetColor(string hex)
        {
            if (!string.IsNullOrEmpty(hex))
            {
                try
                {
                    return (Color)ColorConverter.ConvertFromString(hex);
                }
                catch
                {
                }
            }

            return null;
        }


        /// <summary>
        /// Compares by value rather than by reference. Both brushes must have exactly the same
        /// runtime type; solid and linear gradient brushes then go to their own helpers, and any
        /// other brush type yields false.
        /// </summary>
        public static bool BrushesAreEqual(Brush brushA, Brush brushB)
        {
            var Type = brushA.GetType();

            if (Type != brushB.GetType())
            {
                return false;
            }

            if (Type == typeof(SolidColorBrush))
            {
                return SolidColorBrushesAreEqual((SolidColorBrush)brushA, (SolidColorBrush)brushB);
            }
            else if (Type == typeof(LinearGradientBrush))
            {
                return LinearGradientBrushesAreEqual((LinearGradientBrush)brushA, (LinearGradientBrush)brushB);
            }

            return false;
        }

        /// <summary>
        /// Only Color is compared; Opacity and transforms play no part.
        /// </summary>
        public static bool SolidColorBrushesAreEqual(SolidColorBrush brushA, SolidColorBrush brushB)
        {
            return brushA.Color == brushB.Color;
        }

        /// <summary>
        /// Equal when start and end points match and the stops agree one by one in color, taken in
        /// collection order; stop offsets are not compared.
        /// </summary>
        public static bool LinearGradientBrushesAreEqual(LinearGradientBrush brushA, LinearGradientBrush brushB)
        {
            if (brushA.StartPoint != brushB.StartPoint || brushA.EndPoint != brushB.EndPoint)
            {
                return false;
            }

            if (brushA.GradientStops.Count != brushB.GradientStops.Count)
            {
                return false;
            }

            var LastIndex = brushA.GradientStops.Count - 1;

            for (var i = 0; i <= LastIndex; i++)
            {
                if (brushA.GradientStops[i].Color != brushB.GradientStops[i].Color)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns null when color cannot be parsed, and also when the style has no case.
        /// </summary>
        public static Brush CreatePatternBrush(PatternStyle style, string color, bool freeze = true)
        {
            var Color = GetColor(color);

            if (Color.HasValue)
            {
                return CreatePatternBrush(style, Color.Value, freeze);
            }

            return null;
        }

        /// <summary>
        /// The stripe axes span 5 units in absolute coordinates: the two diagonal styles run corner
        /// to corner of a 5 by 5 square, and the 1Px styles run along a single axis. The grid
        /// numbers set the checker square edge, and dots and hatch use a 10-unit tile. Styles
        /// without a case return null.
        /// </summary>
        public static Brush CreatePatternBrush(PatternStyle style, Color color, bool freeze = true)
        {
            switch (style)
            {
                case PatternStyle.Solid:

                    return CreateSolidBrush(color, freeze);

                case PatternStyle.StripedBackward2Px:

                    return CreateStripedBrush(color, new Point(0, 0), new Point(5, 5), freeze);

                case PatternStyle.StripedForward2Px:

                    return CreateStripedBrush(color, new Point(0, 5), new Point(5, 0), freeze);

                case PatternStyle.StripedBackward1Px:

                    return CreateStripedBrush(color, new Point(0, 0), new Point(0, 5), freeze);

                case PatternStyle.StripedForward1Px:

                    return CreateStripedBrush(color, new Point(0, 0), new Point(5, 0), freeze);

                case PatternStyle.Grid10Px:

                    return CreateCheckerBrush(color, 10, freeze);

                case PatternStyle.Grid5Px:

                    return CreateCheckerBrush(color, 5, freeze);

                case PatternStyle.Grid1Px:

                    return CreateCheckerBrush(color, 1, freeze);

                case PatternStyle.Dots:

                    return CreateDotFillBrush(color, 10, 1, freeze);

                case PatternStyle.Hatch:

                    return CreateHatchBrush(color, 10, freeze);
            }

            return null;
        }

        public static SolidColorBrush CreateSolidBrush(Color color, bool freeze = true)
        {
            var Brush = new SolidColorBrush(color);

            if (freeze)
            {
                Brush.Freeze();
            }

            return Brush;
        }

        /// <summary>
        /// Two stops at the same offset 0.5 give a hard edge with no blend, so the first half of
        /// each period along the start-end axis is transparent and the second half is color.
        /// Absolute mapping measures the points in device-independent units instead of relative to
        /// the filled area. Repeat carries the stripes on past the end point. Example: (0,0) to
        /// (0,5) gives horizontal bands 2.5 units tall, alternating clear and colored.
        /// </summary>
        public static LinearGradientBrush CreateStripedBrush(Color color, Point startPoint, Point endPoint, bool freeze = true)
        {
            var Brush = new LinearGradientBrush
            {
                StartPoint = startPoint,
                EndPoint = endPoint,
                MappingMode = BrushMappingMode.Absolute,
                SpreadMethod = GradientSpreadMethod.Repeat
            };

            Brush.GradientStops.Add(new GradientStop(Colors.Transparent, 0.5));
            Brush.GradientStops.Add(new GradientStop(color, 0.5));

            if (freeze)
            {
                Brush.Freeze();
            }

            return Brush;
        }

        /// <summary>
        /// Draws colored squares at (0,0) and (size,size) in a tile 2*size wide and tall, leaving
        /// the other two quarters transparent, then repeats the tile. Example: size 10 gives a 20
        /// by 20 tile with two 10-unit colored squares on its diagonal.
        /// </summary>
        public static DrawingBrush CreateCheckerBrush(Color color, double size, bool freeze = true)
        {
            var SolidBrush = CreateSolidBrush(color);

            var Geometry = new GeometryGroup();

            Geometry.Children.Add(new RectangleGeometry(new Rect(0, 0, size, size)));
            Geometry.Children.Add(new RectangleGeometry(new Rect(size, size, size, size)));

            var Brush = new DrawingBrush
            {
                TileMode = TileMode.Tile,
                ViewportUnits = BrushMappingMode.Absolute,
                Viewport = new Rect(0, 0, size * 2, size * 2),
                Drawing = new GeometryDrawing(SolidBrush, null, Geometry),
            };

            if (freeze)
            {
                Brush.Freeze();
            }

            return Brush;
        }

        /// <summary>
        /// Fits a viewbox that is larger than the dot by padding on each side into a size-by-size
        /// tile, which shrinks the dot. With size 10 and padding 1, the 12-unit viewbox scales by
        /// 10/12, so the dot is about 8.33 units wide. The dot sits at the viewbox origin, so the
        /// remaining 1.67 units of gap fall to its right and below it.
        /// </summary>
        public static DrawingBrush CreateDotFillBrush(Color color, double size, double padding, bool freeze = true)
        {
            var SolidBrush = CreateSolidBrush(color);

            var EllipseGeometry = new EllipseGeometry(new Rect(0, 0, size, size));

            var PaddingSum = padding * 2;

            var Brush = new DrawingBrush
            {
                TileMode = TileMode.Tile,
                Viewport = new Rect(0, 0, size, size),
                ViewportUnits = BrushMappingMode.Absolute,
                Viewbox = new Rect(0, 0, size + PaddingSum, size + PaddingSum),
                ViewboxUnits = BrushMappingMode.Absolute,
                Drawing = new GeometryDrawing(SolidBrush, null, EllipseGeometry),
            };

            if (freeze)
            {
                Brush.Freeze();
            }

            return Brush;
        }

        /// <summary>
        /// Strokes both diagonals of a size-by-size tile with a 1-unit pen and no fill. Viewbox and
        /// viewport match, so nothing is scaled, and tiling joins the diagonals into a crossing
        /// lattice.
        /// </summary>
        public static DrawingBrush CreateHatchBrush(Color color, double size, bool freeze = true)
        {
            var SolidBrush = CreateSolidBrush(color);

            var Geometry = new GeometryGroup();

            Geometry.Children.Add(new LineGeometry(new Point(0, 0), new Point(size, size)));
            Geometry.Children.Add(new LineGeometry(new Point(0, size), new Point(size, 0)));

            var Brush = new DrawingBrush
            {
                TileMode = TileMode.Tile,
                Viewport = new Rect(0, 0, size, size),
                ViewportUnits = BrushMappingMode.Absolute,
                Viewbox = new Rect(0, 0, size, size),
                ViewboxUnits = BrushMappingMode.Absolute,
                Drawing = new GeometryDrawing(null, new Pen(SolidBrush, 1), Geometry),
            };

            if (freeze)
            {
                Brush.Freeze();
            }

            return Brush;
        }
    }
}
