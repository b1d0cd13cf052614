/*
 * Compares WPF brushes by value and tests whether a brush is an opaque solid color. Both methods
 * are static and keep no state. IsEqualTo runs an ordered chain of checks: exact runtime type,
 * then reference identity, then a property comparison for solid, linear gradient, radial gradient
 * or image brushes. It stops at the first check that settles the result.
 */
using Microsoft.VisualBasic;
using System.Windows.Media;
namespace ixdeMex.Framework.WPF.Controls
{
    public sealed class BrushHelper
    {
        /// <summary>
        /// Reads only the alpha channel of Color: a SolidColorBrush with A = 255 gives true, and A
        /// = 254 gives false. Null and every non-solid brush fail the as-cast and return false.
        /// </summary>
        public static bool IsOpaqueSolidColorBrush(Brush brush)
        {
            var colorBrush = brush as SolidColorBrush;
            if (colorBrush == null)
            {
                return false;
            }

            Color color = colorBrush.Color;
            return color.A == 255;
        }

        /// <summary>
        /// Both arguments must be non-null, because GetType is called on each before any other
        /// check. Colors are compared exactly with ==, while Opacity, offsets and radii go through
        /// DoubleUtility.AreClose instead of ==. Example: two separate SolidColorBrush instances
        /// with the same Color and Opacity 1.0 pass the type check, fail the reference check and
        /// return true from the solid-brush branch.
        /// </summary>
        public static bool IsEqualTo(Brush brush, Brush otherBrush)
        {
            // Are the types the same?
            if (brush.GetType() != otherBrush.GetType())
            {
                // Because the runtime types must match exactly, each branch below only ever sees
                // two brushes of one kind, so only one pair of as-casts can succeed.
                return false;
            }

            // Are the references the same?
            if (object.ReferenceEquals(brush, otherBrush))
            {
                return true;
            }

            // Are they both solid brushes equal by value?
            var BrushSolid = brush as SolidColorBrush;
            var OtherSolid = otherBrush as SolidColorBrush;
            if (BrushSolid != null && OtherSolid != null)
            {
                return BrushSolid.Color == OtherSolid.Color
                    && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushSolid.Opacity, OtherSolid.Opacity);
            }

            // Are they both linear gradient brushes equal by value?
            var BrushLinearGradient = brush as LinearGradientBrush;
            var OtherLinearGradient = otherBrush as LinearGradientBrush;
            if (BrushLinearGradient != null && OtherLinearGradient != null)
            {
                if (!(BrushLinearGradient.ColorInterpolationMode == OtherLinearGradient.ColorInterpolationMode
                    && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushLinearGradient.Opacity, OtherLinearGradient.Opacity)
                    && BrushLinearGradient.EndPoint == OtherLinearGradient.EndPoint
                    && BrushLinearGradient.MappingMode == OtherLinearGradient.MappingMode
                    && BrushLinearGradient.GradientStops.Count == OtherLinearGradient.GradientStops.Count
                    && BrushLinearGradient.StartPoint == OtherLinearGradient.StartPoint
                    && BrushLinearGradient.SpreadMethod == OtherLinearGradient.SpreadMethod))
                {
                    // Simple properties are not equal 
                    return false;
                }

                // The Count check above guarantees both collections have the same length, so
                // indexing the other brush's stops cannot run past its end. Stops are matched by
                // position, so the same stops listed in a different order make the brushes
                // unequal.
                for (int i = 0; i <= BrushLinearGradient.GradientStops.Count - 1; i++)
                {
                    if (!(BrushLinearGradient.GradientStops[i].Color == OtherLinearGradient.GradientStops[i].Color
                        && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushLinearGradient.GradientStops[i].Offset, OtherLinearGradient.GradientStops[i].Offset)))
                    {
                        // Gradient stops aren't equal
                        return false;
                    }
                }

                return true;
            }

            // Are they both radial gradient brushes by value?
            var BrushRadialGradient = brush as RadialGradientBrush;
            var OtherRadialGradient = otherBrush as RadialGradientBrush;
            if (BrushRadialGradient != null && OtherRadialGradient != null)
            {
                if (!(BrushRadialGradient.ColorInterpolationMode == OtherRadialGradient.ColorInterpolationMode
                    && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushRadialGradient.Opacity, OtherRadialGradient.Opacity)
                    && BrushRadialGradient.GradientOrigin == OtherRadialGradient.GradientOrigin
                    && BrushRadialGradient.MappingMode == OtherRadialGradient.MappingMode
                    && BrushRadialGradient.GradientStops.Count == OtherRadialGradient.GradientStops.Count
                    && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushRadialGradient.RadiusX, OtherRadialGradient.RadiusX)
                    && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushRadialGradient.RadiusY, OtherRadialGradient.RadiusY)
                    && BrushRadialGradient.SpreadMethod == OtherRadialGradient.SpreadMethod))
                {
                    // Simple properties are not equal 
                    return false;
                }

                // Uses the same position-by-position stop comparison as the linear case, kept in
                // range by the same Count check.
                for (int i = 0; i <= BrushRadialGradient.GradientStops.Count - 1; i++)
                {
                    if (!(BrushRadialGradient.GradientStops[i].Color == OtherRadialGradient.GradientStops[i].Color
                        && ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushRadialGradient.GradientStops[i].Offset, OtherRadialGradient.GradientStops[i].Offset)))
                    {
                        // Gradient stops aren't equal
                        return false;
                    }
                }

                return true;
            }

            // Are they both image brushes by value?
            var BrushImage = brush as ImageBrush;
            var OtherImage = otherBrush as ImageBrush;
            if (BrushImage != null && OtherImage != null)
            {
                // The ImageSource is compared by reference only, so two brushes holding separately
                // loaded copies of the same picture count as different.
                if (!(BrushImage.AlignmentX == OtherImage.AlignmentX &&
                    BrushImage.AlignmentY == OtherImage.AlignmentY &&
                    ixdeMex.Framework.Core.Utilities.DoubleUtility.AreClose(BrushImage.Opacity, OtherImage.Opacity) &&
                    BrushImage.Stretch == OtherImage.Stretch &&
                    BrushImage.TileMode == OtherImage.TileMode &&
                    BrushImage.Viewbox == OtherImage.Viewbox &&
                    BrushImage.ViewboxUnits == OtherImage.ViewboxUnits &&
                    BrushImage.Viewport == OtherImage.Viewport &&
                    BrushImage.ViewportUnits == OtherImage.ViewportUnits &&
                    object.ReferenceEquals(BrushImage.ImageSource, OtherImage.ImageSource)))
                {
                    // Simple properties are not equal or the image source is a different instance; can't compare the image sources by value.
                    return false;
                }

                return true;
            }

            // Reached for distinct instances of any other brush type, such as VisualBrush or
            // DrawingBrush, which are never compared by value.
            return false;
        }
    }
}
