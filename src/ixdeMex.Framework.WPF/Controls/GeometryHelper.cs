/*
 * Builds and tests WPF geometry for rounded, bordered controls. GetRoundRectangle works out one
 * elliptical corner box per corner from the outer rectangle, half of each border side and the
 * corner radii. It shrinks boxes that would overlap, then traces a closed clockwise path through
 * them. The other helpers are small, stateless calculations: hit-testing an ellipse, snapping a
 * rectangle to whole pixels, adding up or subtracting a Thickness, and zero tests with a fixed
 * tolerance. Nothing is shared between calls.
 */
using System;
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls {
  public sealed class GeometryHelper {
    /// <summary>
    /// Returns a filled, closed StreamGeometry whose straight edges run between four corner arcs.
    /// Each arc is the quarter ellipse that fits inside a corner box of size radius minus half the
    /// adjoining border widths. Because the corner boxes start at the outer rectangle's edges, the
    /// path follows the outer bounds where a corner has no radius.
    /// </summary>
    public static Geometry GetRoundRectangle(Rect baseRect, Thickness thickness, CornerRadius cornerRadius) {
      // A value below double.Epsilon is zero or negative, so each of these checks turns negative
      // radii into 0 before they reach the size arithmetic.
      if (cornerRadius.TopLeft < double.Epsilon)
        cornerRadius.TopLeft = 0.0;
      if (cornerRadius.TopRight < double.Epsilon)
        cornerRadius.TopRight = 0.0;
      if (cornerRadius.BottomLeft < double.Epsilon)
        cornerRadius.BottomLeft = 0.0;
      if (cornerRadius.BottomRight < double.Epsilon)
        cornerRadius.BottomRight = 0.0;
      // Half of each border side is taken off the radii. A side that is zero or negative becomes
      // 0, so it never enlarges a corner.
      double halfLeft = thickness.Left * 0.5;
      if (halfLeft < double.Epsilon)
        halfLeft = 0.0;
      double halfTop = thickness.Top * 0.5;
      if (halfTop < double.Epsilon)
        halfTop = 0.0;
      double halfRight = thickness.Right * 0.5;
      if (halfRight < double.Epsilon)
        halfRight = 0.0;
      double halfBottom = thickness.Bottom * 0.5;
      if (halfBottom < double.Epsilon)
        halfBottom = 0.0;
      // The corner boxes are anchored at the four corners of baseRect and grow inward. Math.Max
      // keeps their sizes non-negative when a half border is larger than the radius.
      Rect rect1 = new Rect(baseRect.Location.X, baseRect.Location.Y, Math.Max(0.0, cornerRadius.TopLeft - halfLeft), Math.Max(0.0, cornerRadius.TopLeft - halfRight));
      Rect rect2 = new Rect(baseRect.Location.X + baseRect.Width - cornerRadius.TopRight + halfRight, baseRect.Location.Y, Math.Max(0.0, cornerRadius.TopRight - halfRight), Math.Max(0.0, cornerRadius.TopRight - halfTop));
      Rect rect3 = new Rect(baseRect.Location.X + baseRect.Width - cornerRadius.BottomRight + halfRight, baseRect.Location.Y + baseRect.Height - cornerRadius.BottomRight + halfBottom, Math.Max(0.0, cornerRadius.BottomRight - halfRight), Math.Max(0.0, cornerRadius.BottomRight - halfBottom));
      Rect rect4 = new Rect(baseRect.Location.X, baseRect.Location.Y + baseRect.Height - cornerRadius.BottomLeft + halfBottom, Math.Max(0.0, cornerRadius.BottomLeft - halfLeft), Math.Max(0.0, cornerRadius.BottomLeft - halfBottom));
      // When the top-left and top-right boxes overlap, the full width is split between them in
      // proportion to their widths. For example, with width 100 and both boxes 60 wide, the right
      // edge is 60 and the left edge is 40, so each box gets 50 and the right box starts at 50.
      if (rect1.Right > rect2.Left) {
        double splitSize = rect1.Width / (rect1.Width + rect2.Width) * baseRect.Width;
        rect1 = new Rect(rect1.Location.X, rect1.Location.Y, splitSize, rect1.Height);
        rect2 = new Rect(baseRect.Left + splitSize, rect2.Location.Y, Math.Max(0.0, baseRect.Width - splitSize), rect2.Height);
      }
      // This is the same proportional split for the right side, applied to heights, when the
      // top-right box runs past the top of the bottom-right box.
      if (rect2.Bottom > rect3.Top) {
        double splitSize = rect2.Height / (rect2.Height + rect3.Height) * baseRect.Height;
        rect2 = new Rect(rect2.Location.X, rect2.Location.Y, rect2.Width, splitSize);
        rect3 = new Rect(rect3.Location.X, baseRect.Top + splitSize, rect3.Width, Math.Max(0.0, baseRect.Height - splitSize));
      }
      // The bottom edge is treated the same way. The bottom-left box keeps its share from the
      // left, and the bottom-right box takes the remainder of the width.
      if (rect3.Left < rect4.Right) {
        double splitSize = rect4.Width / (rect4.Width + rect3.Width) * baseRect.Width;
        rect4 = new Rect(rect4.Location.X, rect4.Location.Y, splitSize, rect4.Height);
        rect3 = new Rect(baseRect.Left + splitSize, rect3.Location.Y, Math.Max(0.0, baseRect.Width - splitSize), rect3.Height);
      }
      // The left edge is split last, so the top-left box may be resized a second time here after
      // the top-edge split.
      if (rect4.Top < rect1.Bottom) {
        double splitSize = rect1.Height / (rect1.Height + rect4.Height) * baseRect.Height;
        rect1 = new Rect(rect1.Location.X, rect1.Location.Y, rect1.Width, splitSize);
        rect4 = new Rect(rect4.Location.X, baseRect.Top + splitSize, rect4.Width, Math.Max(0.0, baseRect.Height - splitSize));
      }
      // The figure starts at the lower end of the top-left arc and runs clockwise. Each ArcTo goes
      // between opposite corners of its box with the box size as radii, and each LineTo joins the
      // end of one arc to the start of the next.
      StreamGeometry streamGeometry = new StreamGeometry();
      using (StreamGeometryContext geometryContext = streamGeometry.Open()) {
        geometryContext.BeginFigure(rect1.BottomLeft, true, true);
        geometryContext.ArcTo(rect1.TopRight, rect1.Size, 0.0, false, SweepDirection.Clockwise, true, true);
        geometryContext.LineTo(rect2.TopLeft, true, true);
        geometryContext.ArcTo(rect2.BottomRight, rect2.Size, 0.0, false, SweepDirection.Clockwise, true, true);
        geometryContext.LineTo(rect3.TopRight, true, true);
        geometryContext.ArcTo(rect3.BottomLeft, rect3.Size, 0.0, false, SweepDirection.Clockwise, true, true);
        geometryContext.LineTo(rect4.BottomRight, true, true);
        geometryContext.ArcTo(rect4.TopLeft, rect4.Size, 0.0, false, SweepDirection.Clockwise, true, true);
      }
      return streamGeometry;
    }

    /// <summary>
    /// Tests whether a point lies inside or on the ellipse of the given size centred on
    /// circleCenter, using the sum of squared normalised offsets. For example, with size 10x20 and
    /// the point at offset (3,8), the sum is 9/25 + 64/100 = 1.0, so the point counts as inside. A
    /// zero width or height yields Infinity or NaN, so the result is false.
    /// </summary>
    public static bool InCircle(Point circleCenter, Size circleSize, Point hitTestPoint) {
      double halfWidth = circleSize.Width / 2.0;
      double halfHeight = circleSize.Height / 2.0;
      double left = circleCenter.X - halfWidth;
      double right = circleCenter.X + halfWidth;
      double top = circleCenter.Y - halfHeight;
      double bottom = circleCenter.Y + halfHeight;
      double radiusX = (right - left) / 2.0;
      double radiusY = (bottom - top) / 2.0;
      double offsetX = hitTestPoint.X - (left + right) / 2.0;
      double offsetY = hitTestPoint.Y - (top + bottom) / 2.0;
      double radiusXSquared = radiusX * radiusX;
      double radiusYSquared = radiusY * radiusY;
      return offsetX * offsetX / radiusXSquared + offsetY * offsetY / radiusYSquared <= 1.0;
    }

    /// <summary>
    /// Rounds the edges first and takes the size from the rounded edges, so rectangles that share
    /// an edge still share it after rounding. Math.Round rounds halves to even: Left 0.5 and Right
    /// 10.5 become 0 and 10, giving width 10.
    /// </summary>
    public static Rect RoundToPixel(Rect target) => new Rect(Math.Round(target.Left), Math.Round(target.Top), Math.Round(target.Right) - Math.Round(target.Left), Math.Round(target.Bottom) - Math.Round(target.Top));

    public static Size CollapseThickness(Thickness thick) => new Size(thick.Left + thick.Right, thick.Top + thick.Bottom);

    /// <summary>
    /// Moves the origin in by Left and Top and shrinks the size by both sides. The size is clamped
    /// at 0, but the origin still moves by the full amount.
    /// </summary>
    public static Rect Deflate(Rect rect, Thickness thick) => new Rect(rect.Left + thick.Left, rect.Top + thick.Top, Math.Max(0.0, rect.Width - thick.Left - thick.Right), Math.Max(0.0, rect.Height - thick.Top - thick.Bottom));

    /// <summary>
    /// Uses a small fixed tolerance rather than an exact comparison, so values left over from
    /// floating-point arithmetic still count as zero.
    /// </summary>
    public static bool IsZero(double value) => Math.Abs(value) < 2.22044604925031E-15;

    public static bool IsZero(Thickness thick) => GeometryHelper.IsZero(thick.Left) && GeometryHelper.IsZero(thick.Top) && GeometryHelper.IsZero(thick.Right) && GeometryHelper.IsZero(thick.Bottom);

    public static bool IsZero(CornerRadius corner) => GeometryHelper.IsZero(corner.TopLeft) && GeometryHelper.IsZero(corner.TopRight) && GeometryHelper.IsZero(corner.BottomRight) && GeometryHelper.IsZero(corner.BottomLeft);
  }
}
