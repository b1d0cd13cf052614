/*
 * Paints a blurred copy of the region of another element that sits at this element's position,
 * giving a frosted-glass panel. Setting VisualSource wraps that element in a VisualBrush. The
 * brush's absolute Viewbox is this element's own rectangle mapped into the source's coordinates,
 * and the brush is stored as Background. OnRender fills this element's bounds with that brush,
 * rounded by Radius, and the single BlurEffect blurs the result. LayoutUpdated re-aims the Viewbox
 * after layout passes so the copied region follows moves. OnRenderSizeChanged clips the output to
 * the rounded bounds.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Effects;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ClippedBlur : FrameworkElement
    {
        /// <summary>
        /// Default 20; the change callback copies the value into the shared BlurEffect instead of
        /// creating a new effect.
        /// </summary>
        public static readonly DependencyProperty BlurRadiusProperty = DependencyProperty.Register("BlurRadius", typeof(double), typeof(ClippedBlur), new FrameworkPropertyMetadata(20.0d, (sender, e) => ((ClippedBlur)sender).UpdateEffect()));
        public double BlurRadius
        {
            get
            {
                return (double)GetValue(BlurRadiusProperty);
            }
            set
            {
                SetValue(BlurRadiusProperty, value);
            }
        }

        /// <summary>
        /// Used both for the rounded fill in OnRender and for the clip built in
        /// OnRenderSizeChanged.
        /// </summary>
        public static readonly DependencyProperty RadiusProperty = DependencyProperty.Register("Radius", typeof(double), typeof(ClippedBlur), new FrameworkPropertyMetadata(0.0d, FrameworkPropertyMetadataOptions.AffectsRender));
        public double Radius
        {
            get
            {
                return (double)GetValue(RadiusProperty);
            }
            set
            {
                SetValue(RadiusProperty, value);
            }
        }

        /// <summary>
        /// Brush painted by OnRender; OnVisualSourceUpdated fills it in, but it can also be set
        /// directly when no VisualSource is used.
        /// </summary>
        public static readonly DependencyProperty BackgroundProperty = DependencyProperty.Register("Background", typeof(Brush), typeof(ClippedBlur), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsRender));
        public Brush Background
        {
            get
            {
                return (Brush)GetValue(BackgroundProperty);
            }
            set
            {
                SetValue(BackgroundProperty, value);
            }
        }

        public static DependencyProperty VisualSourceProperty = DependencyProperty.Register("VisualSource", typeof(UIElement), typeof(ClippedBlur), new FrameworkPropertyMetadata(null, (sender, e) => ((ClippedBlur)sender).OnVisualSourceUpdated((UIElement)e.OldValue, (UIElement)e.NewValue)));
        public UIElement VisualSource
        {
            get
            {
                return (UIElement)GetValue(VisualSourceProperty);
            }
            set
            {
                SetValue(VisualSourceProperty, value);
            }
        }

        /// <summary>
        /// Rebuilds Background each time the source element changes; the old value is not used.
        /// </summary>
        private void OnVisualSourceUpdated(UIElement oldValue, UIElement newValue)
        {
            if (newValue is not null)
            {
                var brush = new VisualBrush(newValue);
                // With Stretch.None and an absolute Viewbox, the source's region is shown at its
                // own scale instead of being stretched to fill this element.
                brush.Stretch = Stretch.None;
                brush.ViewboxUnits = BrushMappingMode.Absolute;
                brush.Viewbox = GetTargetViewbox(newValue);
                // SetCurrentValue changes the effective value without replacing a binding or local
                // value set on Background.
                SetCurrentValue(BackgroundProperty, brush);
            }
            else
            {
                // Removing the source clears the local value, so Background falls back to its null
                // default unless a style supplies one, and OnRender then paints nothing.
                ClearValue(BackgroundProperty);
            }
        }

        /// <summary>
        /// One effect instance created in the constructor and then only mutated, so Effect never
        /// needs to be reassigned.
        /// </summary>
        private readonly BlurEffect _Effect;

        public ClippedBlur()
        {
            _Effect = new System.Windows.Media.Effects.BlurEffect();
            // The field is assigned before UpdateEffect runs because UpdateEffect writes into it;
            // this gives the effect the default radius of 20 up front.
            UpdateEffect();
            Effect = _Effect;

            SnapsToDevicePixels = true;
            // Renders the element together with its blur into a cached bitmap, snapped to device
            // pixels so the edges stay sharp.
            CacheMode = new System.Windows.Media.BitmapCache() { SnapsToDevicePixels = true };
            // LayoutUpdated is raised after layout passes anywhere in the tree, so the Viewbox
            // keeps following this element when it moves relative to the source.
            LayoutUpdated += (s, e) => UpdateViewBox();
        }

        private void UpdateEffect()
        {
            _Effect.Radius = BlurRadius;
        }

        private void UpdateViewBox()
        {
            // Only a VisualBrush has a Viewbox to re-aim; a plain brush set directly on Background
            // is left alone.
            if (Background is VisualBrush && VisualSource is not null)
            {
                ((VisualBrush)Background).Viewbox = GetTargetViewbox(VisualSource);
            }
        }

        private Rect GetTargetViewbox(UIElement target)
        {
            // Maps this element's origin into the target's coordinates: if this element sits 50
            // right and 30 down from the source's origin, the Viewbox is (50, 30) and this
            // element's size.
            var offset = TranslatePoint(new Point(0, 0), target);
            return new Rect(offset.X, offset.Y, ActualWidth, ActualHeight);
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            if (Background != null)
            {
                var bodyRect = new Rect(0, 0, ActualWidth, ActualHeight);
                if (Radius > 0d)
                {
                    drawingContext.DrawRoundedRectangle(Background, null, bodyRect, Radius, Radius);
                }
                else
                {
                    drawingContext.DrawRectangle(Background, null, bodyRect);
                }
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            // The clip is rebuilt only here, from the new size and the Radius current at that
            // moment, so nothing outside the rounded bounds shows.
            var clippingRect = new Rect(0, 0, sizeInfo.NewSize.Width, sizeInfo.NewSize.Height);
            var clippingGeometry = new RectangleGeometry(clippingRect, Radius, Radius);
            clippingGeometry.Freeze();
            Clip = clippingGeometry;
        }
    }
}
