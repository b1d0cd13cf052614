/*
 * Draws each visible annotation with the first registered renderer that accepts it. Annotations
 * that no renderer accepts are skipped, and a null sequence draws nothing.
 */
using System;using System.Collections.Generic;using System.Linq;using System.Windows;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	using IAnnotation = ixdeMex.Framework.Core.Charting.IAnnotation;	

	public class AnnotationsRenderManager : IAnnotationsRenderManager
	{
		private List<IAnnotationRenderer> _Renderers;
		
		public AnnotationsRenderManager()
		{
			// Only rectangle annotations have a renderer here, and list order matters because the
			// first renderer whose CanRender returns true wins.
			_Renderers = new List<IAnnotationRenderer>()
			{
				new RectangleAnnotationRenderer()
			};
		}
		
		public void Render(DrawingContext context, Size viewportSize, System.Collections.Generic.IEnumerable<ixdeMex.Framework.Core.Charting.IAnnotation> annotations)
		{
			if (annotations != null)
			{
				foreach (IAnnotation annotation in annotations.Where(x => x.IsVisible))
				{
					IAnnotationRenderer firstRenderer = _Renderers.Where(x => x.CanRender(annotation)).FirstOrDefault();
					if (firstRenderer != null)
					{
						firstRenderer.Render(context, viewportSize, annotation);
					}
				}
			}
		}

	}
}
