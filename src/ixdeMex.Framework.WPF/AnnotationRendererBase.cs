/*
 * Lets a renderer declare the single annotation type it draws: CanRender tests the runtime type,
 * and Render casts and forwards to the subclass's RenderInternal.
 */
using System;using System.Windows;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	public abstract class AnnotationRendererBase<T> : IAnnotationRenderer where T : ixdeMex.Framework.Core.Charting.IAnnotation
	{
		protected AnnotationRendererBase()
		{
		}

		public bool CanRender(ixdeMex.Framework.Core.Charting.IAnnotation annotation)
		{
			return annotation is T;
		}
		public void Render(DrawingContext context, Size viewportSize, ixdeMex.Framework.Core.Charting.IAnnotation annotation)
		{
			// The cast throws for any other annotation type, so callers check CanRender first.
			RenderInternal(context, viewportSize, (T)annotation);
		}
		protected abstract void RenderInternal(DrawingContext context, Size viewportSize, T annotation);
	}
}
