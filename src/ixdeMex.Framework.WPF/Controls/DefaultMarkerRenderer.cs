namespace ixdeMex.Framework.WPF.Controls
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;
	using ixdeMex.Framework.Core.Charting;
	using ixdeMex.Framework.Core.Validation;
	using ixdeMex.Framework.WPF.Styles;

	/// <summary>
	/// Draws chart markers as filled shapes without an outline pen, centred on the data point.
	/// </summary>
	public class DefaultMarkerRenderer
        : IMarkerRenderer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DefaultMarkerRenderer"/> class.
        /// </summary>
        public DefaultMarkerRenderer()
        {
        }

        /// <summary>
        /// Geometry, centre and scale are worked out once here and captured by the returned
        /// delegate, so each marker drawn through the context reuses them instead of looking up the
        /// shape again.
        /// </summary>
        public MarkerRenderContext CreateContext(DrawingContext drawingContext, MarkerType markerType, double markerSize, Brush brush)
        {
            var geometry = GetMarkerGeometry(markerType);

            double translateX = 0;
            double translateY = 0;
            ScaleTransform transform = null;

            if (geometry != null)
            {
                // in any situation we calculate the center of the geometry
                translateX = geometry.Bounds.Left + (geometry.Bounds.Width / 2);
                translateY = geometry.Bounds.Top + (geometry.Bounds.Height / 2);

                // in most cases we need offset for the translate of the geometry so we can
                // better use the real point
                transform = new ScaleTransform(markerSize / geometry.Bounds.Width, markerSize / geometry.Bounds.Height, translateX, translateY);
            }

            return new MarkerRenderContext(
                (x, y, data, style)
                    => Render(
                            drawingContext, markerType, markerSize, brush
                            , geometry, translateX, translateY, transform
                            , x, y, data, style));
        }

        /// <summary>
        /// Renders the specified marker.
        /// </summary>
        /// <param name="drawingContext">The drawing context.</param>
        /// <param name="markerType">Type of the marker.</param>
        /// <param name="markerSize">Size of the marker.</param>
        /// <param name="brush">The brush.</param>
        /// <param name="geometry">The geometry.</param>
        /// <param name="translateX">The translate x.</param>
        /// <param name="translateY">The translate y.</param>
        /// <param name="transform">The transform.</param>
        /// <param name="x">The x.</param>
        /// <param name="y">The y.</param>
        /// <param name="data">The data.</param>
        /// <param name="style">The render style.</param>
        protected virtual void Render(
            DrawingContext drawingContext
            , MarkerType markerType
            , double markerSize
            , Brush brush
            , Geometry geometry
            , double translateX
            , double translateY
            , ScaleTransform transform
            , double x
            , double y
            , object data
            , MarkerRenderStyle style)
        {
            var actualMarkerSize = markerSize;

            // Hover and selected enlarge the marker by a fixed number of device-independent units
            // rather than a ratio, so a 6 marker hovers at 10 and selects at 12.
            switch (style)
            {
                case MarkerRenderStyle.Hover:
                    actualMarkerSize += 4;
                    break;

                case MarkerRenderStyle.Selected:
                    actualMarkerSize += 6;
                    break;
            };

            // Point markers draw nothing, and types without a case here are skipped too.
            switch (markerType)
            {
                case MarkerType.Circle:
                    drawingContext.DrawEllipse(
                        brush,
                        null,
                        new Point(x, y),
                        actualMarkerSize / 2,
                        actualMarkerSize / 2);

                    break;

                case MarkerType.BoundingBox:
                    drawingContext.DrawRectangle(
                        brush,
                        null,
                        new Rect(
                            x - actualMarkerSize / 2,
                            y - actualMarkerSize / 2,
                            actualMarkerSize,
                            actualMarkerSize));

                    break;

                case MarkerType.Diamond:
                case MarkerType.Triangle:
                case MarkerType.Cross:
                case MarkerType.Plus:
                case MarkerType.Star:
                    // due to each frozen state not needed since render in the drawing context
                    drawingContext.PushTransform(new TranslateTransform(x - translateX, y - translateY));
                    // This scale is fixed to the plain markerSize when the context is created, so
                    // unlike circles and squares these shapes do not grow on hover or selection.
                    drawingContext.PushTransform(transform);

                    // render the real geometry
                    drawingContext.DrawGeometry(brush, null, geometry);

                    // Each pushed transform needs one Pop, or later drawing on the same context
                    // would stay offset and scaled.
                    drawingContext.Pop();
                    drawingContext.Pop();

                    break;

                case MarkerType.Point:
                    break;
            }
        }

        /// <summary>
        /// Gets the marker geometry.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns></returns>
        protected virtual Geometry GetMarkerGeometry(MarkerType type)
        {
            // Circle, BoundingBox and Point need no geometry, so they fall through and get null.
            Geometry result = null;

            switch (type)
            {
                case MarkerType.Diamond:
                    result = Icons.DiamondGeometry;
                    break;

                case MarkerType.Triangle:
                    result = Icons.TriangleGeometry;
                    break;

                case MarkerType.Cross:
                    result = Icons.SystemCloseGeometry;
                    break;

                case MarkerType.Plus:
                    result = Icons.PlusGeometry;
                    break;

                case MarkerType.Star:
                    result = Icons.StarGeometry;
                    break;
            }

            return result;
        }
    }
}
