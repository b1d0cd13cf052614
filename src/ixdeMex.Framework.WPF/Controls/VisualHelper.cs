using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Helper class for taking a snapshot of an element 
    /// </summary>
    public sealed class VisualHelper
    {
        private VisualHelper()
        {
        }

        /// <summary>
        /// Creates DataTemplate and set Source of the FrameworkElement to Background of Border as ImageBrush.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        public static DataTemplate CreateSourceDataTemplate(FrameworkElement element)
        {
            // The bounds include any drop shadow, so both the snapshot and the Border are sized to
            // hold it.
            var bounds = EffectHelper.GetElementBoundsWithEffect(element);
            var source = RenderBitmap(element, bounds);

            var brush = new ImageBrush(source);

            var borderFactory = new FrameworkElementFactory(typeof(Border));
            // A fixed Width and Height matching the bitmap's size in DIPs let the ImageBrush fill
            // the Border without rescaling.
            borderFactory.SetValue(Border.WidthProperty, bounds.Width);
            borderFactory.SetValue(Border.HeightProperty, bounds.Height);
            borderFactory.SetValue(Border.BackgroundProperty, brush);

            return new DataTemplate { VisualTree = borderFactory };
        }

        /// <summary>
        /// Renders as a bitmap.
        /// </summary>
        /// <param name="element"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        public static RenderTargetBitmap RenderBitmap(FrameworkElement element, Rect bounds)
        {
            // Only the size of bounds is used here, and the rectangle is placed at the origin.
            var rect = new Rect(0, 0, bounds.Width, bounds.Height);
            var visualBrush = new VisualBrush(element);
            var drawingVisual = new DrawingVisual();

            // Retrieve the current dpi setting.
            var dpiScale = VisualTreeHelper.GetDpi(drawingVisual);

            using (var drawingContext = drawingVisual.RenderOpen())
            {
                drawingContext.DrawRectangle(visualBrush, null, rect);
            }

            // The pixel size is the DIP size times the DPI scale, e.g. 100 DIPs at scale 1.5
            // become 150 pixels. If the result does not fit in an int, checked throws
            // OverflowException instead of wrapping.
            var width = checked((int)Math.Round(bounds.Width * dpiScale.DpiScaleX));
            var height = checked((int)Math.Round(bounds.Height * dpiScale.DpiScaleY));

            // Passing the matching pixels per inch keeps the bitmap's size in DIPs equal to the
            // bounds.
            var bitmap = new RenderTargetBitmap(width, height, dpiScale.PixelsPerInchX, dpiScale.PixelsPerInchY, PixelFormats.Default);
            bitmap.Render(drawingVisual);
            // Freezing makes the bitmap immutable and usable from other threads.
            bitmap.Freeze();

            return bitmap;
        }
    }
}
