/*
 * Renders a visual into a frozen 96 dpi Pbgra32 bitmap. The double overload forwards to the int
 * overload. If allocation runs out of memory, the int overload forces a full garbage collection
 * and retries once.
 */
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Media
{

    public static class VisualExtensions
    {
        public static BitmapSource ToBitmapSource(Visual target, double width, double height)
        {
            // Width and height are rounded to the nearest pixel. checked makes a value outside int
            // range throw instead of wrapping.
            return checked(ToBitmapSource(target, (int)Math.Round(width), (int)Math.Round(height)));
        }

        public static BitmapSource ToBitmapSource(Visual target, int width, int height)
        {
            try
            {
                var Bitmap = new RenderTargetBitmap(width, height, 96d, 96d, PixelFormats.Pbgra32);

                Bitmap.Render(target);
                // Freezing makes the bitmap read-only, so it can be handed to other threads.
                Bitmap.Freeze();

                return Bitmap;
            }
            catch (OutOfMemoryException)
            {
                // Collecting, waiting for finalizers and collecting again frees memory held by
                // finalizable objects before the single retry. A second OutOfMemoryException
                // reaches the caller.
                GC.Collect();
                GC.WaitForPendingFinalizers();
                GC.Collect();

                var RetryBitmap = new RenderTargetBitmap(width, height, 96d, 96d, PixelFormats.Pbgra32);

                RetryBitmap.Render(target);
                RetryBitmap.Freeze();

                return RetryBitmap;
            }
        }
    }
}
