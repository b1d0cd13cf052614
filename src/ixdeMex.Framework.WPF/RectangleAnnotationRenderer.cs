/*
 * Draws a rectangle annotation as a one-unit outline in the annotation's color, falling back to
 * black, after mapping its data ranges onto the viewport.
 */
using ixdeMex.Framework.WPF.Media;using System;using System.Windows;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	using ixdeMex.Framework.Core.Charting;	

	public class RectangleAnnotationRenderer : AnnotationRendererBase<ixdeMex.Framework.Core.Charting.IRectangleAnnotation>
	{
		public RectangleAnnotationRenderer() : base()
		{
		}

		protected override void RenderInternal(DrawingContext context, Size viewportSize, IRectangleAnnotation annotation)
		{
			DataRange xRange = IAxisExtensions.GetViewportForDataRange(annotation.XAxis, annotation.XRange, viewportSize.Width, true);
			DataRange yRange = IAxisExtensions.GetViewportForDataRange(annotation.YAxis, annotation.YRange, viewportSize.Height, true);

			// An axis range that can't be mapped makes the rectangle span the whole viewport in
			// that direction; for example, an invalid Y range in a view 400 high gives 0 to 400.
			if (xRange.IsValid() == false)
			{
				xRange = new DataRange(0, viewportSize.Width);
			}
			if (yRange.IsValid() == false)
			{
				yRange = new DataRange(0, viewportSize.Height);
			}

			if (xRange.IsValid() && yRange.IsValid())
            {
				SolidColorBrush brush = BrushUtility.BrushFromColor(annotation.Color, Brushes.Black, true);
				// Rect takes an origin plus a width and height, so each range's Min gives the
				// corner and its Range gives the size.
				context.DrawRectangle(null, new Pen(brush, 1), new Rect(xRange.Min, yRange.Min, xRange.Range, yRange.Range));
			}
		}
	}
}
