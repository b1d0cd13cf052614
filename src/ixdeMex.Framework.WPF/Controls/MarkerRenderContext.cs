/*
 * Wraps a marker-drawing callback and an optional cleanup callback behind IDisposable, so markers
 * can be drawn inside a using block; Render forwards each call unchanged and Dispose runs the
 * cleanup.
 */
using System;

namespace ixdeMex.Framework.WPF.Controls
{
   public class MarkerRenderContext : IDisposable
   {
      private bool _Disposed;
      private readonly Action<double, double, object, MarkerRenderStyle> _Render;
      private readonly Action _Dispose;



      /// <summary>
      /// Creates new context.
      /// </summary>
      public MarkerRenderContext(Action<double, double, object, MarkerRenderStyle> render)
      {
         // The discard exists only to throw on a null callback.
         _ = render ?? throw new ArgumentNullException(nameof(render));
         _Render = render;
      }
      /// <summary>
      /// Creates new context.
      /// </summary>
      public MarkerRenderContext(Action<double, double, object, MarkerRenderStyle> render, Action dispose)
      {
         _ = render ?? throw new ArgumentNullException(nameof(render));
         _ = dispose ?? throw new ArgumentNullException(nameof(dispose));
         _Render = render;
         _Dispose = dispose;
      }



      public void Render(double x, double y, object data, MarkerRenderStyle style)
      {
         _Render(x, y, data, style);
      }

      public void Dispose()
      {
         // A second Dispose throws instead of being ignored; the cleanup may be absent when the
         // one-argument constructor was used.
         if (_Disposed) throw new ObjectDisposedException(nameof(MarkerRenderContext));
         _Dispose?.Invoke();
         _Disposed = true;
      }
   }
}
