/*
 * Delegates all rendering to one static AnnotationsRenderManager shared by every instance, so its
 * renderer list is built once for the type rather than once per presenter.
 */
using System.Collections.Generic;using System.Windows;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	using IAnnotation = ixdeMex.Framework.Core.Charting.IAnnotation;	

	public class CachingAnnotationsRenderManager : IAnnotationsRenderManager
	{
		private static AnnotationsRenderManager _InteralRenderManager = new AnnotationsRenderManager();
		
		public CachingAnnotationsRenderManager()
		{
		}

		public void Render(DrawingContext context, Size viewportSize, IEnumerable<IAnnotation> annotations)
		{
			_InteralRenderManager.Render(context, viewportSize, annotations);
		}
	}
}
