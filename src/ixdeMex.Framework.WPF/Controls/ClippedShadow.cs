/*
 * Produces a drop shadow that appears only outside a rounded rectangle, leaving the rectangle's
 * own area empty. OnRender fills the bounds with black, rounded by Radius, to give the
 * DropShadowEffect a shape to cast from. The clip set in OnRenderSizeChanged then cuts away that
 * interior and keeps only a band around it. Color, BlurRadius, ShadowDepth and ShadowOpacity each
 * have a change callback that calls UpdateEffect, which copies all four into the single effect
 * instance.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Effects;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ClippedShadow : FrameworkElement
    {
        /// <summary>
        /// Shadow color, black by default; as with the other effect properties, changing it re-runs
        /// UpdateEffect.
        /// </summary>
        public static readonly DependencyProperty ColorProperty = DependencyProperty.Register("Color", typeof(Color), typeof(ClippedShadow), new FrameworkPropertyMetadata(Colors.Black, (sender,
e) => ((ClippedShadow)sender).UpdateEffect()));
        public Color Color
        {
            get
            {
                return (Color)GetValue(ColorProperty);
            }
            set
            {
                SetValue(ColorProperty, value);
            }
        }

        /// <summary>
        /// Default 5; it sets how soft the shadow is and, through _Effect, how wide a band the clip
        /// keeps around the rectangle.
        /// </summary>
        public static readonly DependencyProperty BlurRadiusProperty = DependencyProperty.Register("BlurRadius", typeof(double), typeof(ClippedShadow), new FrameworkPropertyMetadata(5.0d, (sender, e) => ((ClippedShadow)sender).UpdateEffect()));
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
        /// Default 0, so the shadow is centred on the rectangle with no offset.
        /// </summary>
        public static readonly DependencyProperty ShadowDepthProperty = DependencyProperty.Register("ShadowDepth", typeof(double), typeof(ClippedShadow), new FrameworkPropertyMetadata(0.0d, (sender, e) => ((ClippedShadow)sender).UpdateEffect()));
        public double ShadowDepth
        {
            get
            {
                return (double)GetValue(ShadowDepthProperty);
            }
            set
            {
                SetValue(ShadowDepthProperty, value);
            }
        }

        /// <summary>
        /// Default 1; copied into the effect's Opacity, so it fades the shadow as a whole.
        /// </summary>
        public static readonly DependencyProperty ShadowOpacityProperty = DependencyProperty.Register("ShadowOpacity", typeof(double), typeof(ClippedShadow), new FrameworkPropertyMetadata(1.0d, (sender, e) => ((ClippedShadow)sender).UpdateEffect()));
        public double ShadowOpacity
        {
            get
            {
                return (double)GetValue(ShadowOpacityProperty);
            }
            set
            {
                SetValue(ShadowOpacityProperty, value);
            }
        }

        public static readonly DependencyProperty RadiusProperty = DependencyProperty.Register("Radius", typeof(double), typeof(ClippedShadow), new FrameworkPropertyMetadata(0.0d, FrameworkPropertyMetadataOptions.AffectsRender));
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
        /// Single effect instance that UpdateEffect writes all four settings into; Effect is
        /// assigned to it only once.
        /// </summary>
        private readonly DropShadowEffect _Effect;

        public ClippedShadow()
        {
            _Effect = new System.Windows.Media.Effects.DropShadowEffect();
            // Runs before Effect is set so the effect starts with the default color, blur, depth
            // and opacity.
            UpdateEffect();
            Effect = _Effect;

            SnapsToDevicePixels = true;
            CacheMode = new System.Windows.Media.BitmapCache() { SnapsToDevicePixels = true };
        }

        private void UpdateEffect()
        {
            var dropShadowEffect = _Effect;
            dropShadowEffect.Color = Color;
            dropShadowEffect.BlurRadius = BlurRadius;
            dropShadowEffect.ShadowDepth = ShadowDepth;
            dropShadowEffect.Opacity = ShadowOpacity;
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            // The black fill only gives the effect a shape to cast from; the clip removes this
            // area, so the fill itself is not seen.
            var bodyRect = new Rect(0, 0, ActualWidth, ActualHeight);
            if (Radius > 0d)
            {
                drawingContext.DrawRoundedRectangle(System.Windows.Media.Brushes.Black, null, bodyRect, Radius, Radius);
            }
            else
            {
                drawingContext.DrawRectangle(System.Windows.Media.Brushes.Black, null, bodyRect);
            }
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            // The outer clip extends BlurRadius past each edge: for size 100×40 with BlurRadius 5
            // the outer rectangle is (-5, -5, 110, 50).
            double effectSizeAsBlur = _Effect.BlurRadius * 2;
            var clippingRect = new Rect(-_Effect.BlurRadius, -_Effect.BlurRadius, sizeInfo.NewSize.Width + effectSizeAsBlur, sizeInfo.NewSize.Height + effectSizeAsBlur);
            var outerClipGeo = new RectangleGeometry(clippingRect);
            var innerClipRect = new Rect(0, 0, sizeInfo.NewSize.Width, sizeInfo.NewSize.Height);
            // Uses the same Radius as OnRender so the cut-out follows the rounded corners of the
            // drawn shape.
            var innerClipGeo = new RectangleGeometry(innerClipRect, Radius, Radius);
            // Exclude keeps the outer rectangle minus the inner one, leaving a BlurRadius-wide
            // band where the shadow can show.
            var combinedClipGeo = new CombinedGeometry(GeometryCombineMode.Exclude, outerClipGeo, innerClipGeo);
            combinedClipGeo.Freeze();
            Clip = combinedClipGeo;
        }
    }
}
