using System;
using System.Linq;
using System.Reactive;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Renders a target element into a thumbnail bitmap.
    /// </summary>
    public class CreateThumbnailAction : TriggerAction<FrameworkElement>
    {
        /// <summary>
        /// Dependency property for the element to render.
        /// </summary>
        public static readonly DependencyProperty TargetElementProperty =
            DependencyProperty.Register("TargetElement", typeof(FrameworkElement), typeof(CreateThumbnailAction));

        /// <summary>
        /// Dependency property for the thumbnail width.
        /// </summary>
        public static readonly DependencyProperty WidthProperty =
            DependencyProperty.Register("Width", typeof(double), typeof(CreateThumbnailAction), new PropertyMetadata((double)256.0));

        /// <summary>
        /// Dependency property for the thumbnail height.
        /// </summary>
        public static readonly DependencyProperty HeightProperty =
            DependencyProperty.Register("Height", typeof(double), typeof(CreateThumbnailAction), new PropertyMetadata((double)256.0));

        /// <summary>
        /// Dependency property for the image source.
        /// </summary>
        public static readonly DependencyProperty SourceProperty =
            DependencyProperty.Register("Source", typeof(BitmapSource), typeof(CreateThumbnailAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Gets or sets the element to render.
        /// </summary>
        /// <value>
        /// The target element.
        /// </value>
        public FrameworkElement TargetElement
        {
            get { return (FrameworkElement)GetValue(TargetElementProperty); }
            set { SetValue(TargetElementProperty, value); }
        }

        /// <summary>
        /// Gets or sets the thumbnail width.
        /// </summary>
        public double Width
        {
            get { return (double)GetValue(WidthProperty); }
            set { SetValue(WidthProperty, value); }
        }

        /// <summary>
        /// Gets or sets the thumbnail height.
        /// </summary>
        public double Height
        {
            get { return (double)GetValue(HeightProperty); }
            set { SetValue(HeightProperty, value); }
        }

        /// <summary>
        /// Gets or sets the image source.
        /// </summary>
        /// <value>
        /// The source.
        /// </value>
        public BitmapSource Source
        {
            get { return (BitmapSource)GetValue(SourceProperty); }
            set { SetValue(SourceProperty, value); }
        }

        /// <summary>
        /// Creates the thumbnail of the target element.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        protected override void Invoke(object parameter)
        {
            // Without a target the previous Source is kept. Source binds two-way by default, so
            // the rendered bitmap flows back to the bound property.
            if (TargetElement != null)
            {
                Source = GetBitmap(TargetElement, Width, Height);
            }
        }

        protected BitmapSource GetBitmap(FrameworkElement target, double width, double height)
        {
            // Forces a layout pass so that ActualWidth and ActualHeight hold the current size
            // before they are read below.
            target.UpdateLayout();

            // The pixel size is the requested size rounded to whole pixels, so 255.6 becomes 256.
            // At 96 DPI one device-independent unit is one pixel.
            RenderTargetBitmap bitmap = new RenderTargetBitmap((int)Math.Round((double)width), (int)Math.Round((double)height), 96, 96, PixelFormats.Default);
            VisualBrush visualBrush = new VisualBrush(target);
            DrawingVisual drawingVisual = new DrawingVisual();

            // Both scale factors divide by the shorter side, so the aspect ratio is kept and the
            // longer side runs past the bitmap and is cut off. For a 512 by 256 element and a 256
            // by 256 thumbnail, both factors are 1, so only the left 256 by 256 region appears.
            double dpiX = Math.Min(target.ActualWidth, target.ActualHeight);

            double factorX = width / dpiX;

            double factorY = height / dpiX;

            using (DrawingContext dc = drawingVisual.RenderOpen())
            {
                dc.PushTransform(new ScaleTransform(factorX, factorY));
                dc.DrawRectangle(visualBrush, null, new Rect(new Point(), new Point(target.ActualWidth, target.ActualHeight)));
            }

            bitmap.Render(drawingVisual);
            // Freezing makes the bitmap read-only and lets other threads read it.
            bitmap.Freeze();

            return bitmap;
        }
    }
}
