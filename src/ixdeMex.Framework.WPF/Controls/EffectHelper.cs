/*
 * Computes the rectangle an element covers once its drop shadow is drawn, so that a snapshot can
 * be sized to include the shadow. GetElementBoundsWithEffect starts from the element's own size at
 * the origin. It widens that rectangle through GetDropShadowRenderBounds only when the element's
 * effect is a DropShadowEffect; any other effect, or none, leaves the size unchanged.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Effects;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Helper class for rendering Effect with its element
    /// </summary>
    public sealed class EffectHelper
    {
        private EffectHelper()
        {
        }

        /// <summary>
        /// 엘리먼트의 이펙트에 대한 Bounds를 반환합니다.
        /// </summary>
        /// <param name="visual"></param>
        /// <returns></returns>
        public static Rect GetElementBoundsWithEffect(FrameworkElement visual)
        {
            var origianlBounds = new Rect(0, 0, visual.ActualWidth, visual.ActualHeight);

            var visualEffect = VisualTreeHelper.GetEffect(visual);

            if (visualEffect != null && visualEffect is DropShadowEffect)
            {
                return GetDropShadowRenderBounds((DropShadowEffect)visualEffect, origianlBounds);
            }

            return origianlBounds;
        }

        /// <summary>
        /// DropShadowEffect의 Bounds를 반환합니다.
        /// </summary>
        /// <param name="effect"></param>
        /// <param name="contentBounds"></param>
        /// <returns></returns>
        public static Rect GetDropShadowRenderBounds(DropShadowEffect effect, Rect contentBounds)
        {
            var top_left = new Point();
            var bottom_right = new Point();
            // Direction is taken in degrees and turned into radians, then ShadowDepth is split
            // into a horizontal and a vertical offset.
            var angleInRadian = (0.017453292519943295 * effect.Direction);
            var distanceX = effect.ShadowDepth * System.Math.Cos(angleInRadian);
            var distanceY = effect.ShadowDepth * System.Math.Sin(angleInRadian);

            // Blur spreads on every side, so each edge first moves out by BlurRadius before the
            // offset is applied to one edge per axis.
            top_left.X = contentBounds.TopLeft.X - effect.BlurRadius;
            top_left.Y = contentBounds.TopLeft.Y - effect.BlurRadius;
            bottom_right.X = contentBounds.BottomRight.X + effect.BlurRadius;
            bottom_right.Y = contentBounds.BottomRight.Y + effect.BlurRadius;

            if (distanceX >= 0)
            {
                bottom_right.X += distanceX;
            }
            else
            {
                top_left.X += distanceX;
            }

            // A positive sine pushes the top edge up and a negative one pushes the bottom edge
            // down.
            if (distanceY >= 0)
            {
                top_left.Y -= distanceY;
            }
            else
            {
                bottom_right.Y -= distanceY;
            }

            // Example: 100x50 content, BlurRadius 5, ShadowDepth 5 and Direction 315 give offsets
            // of about (3.54, -3.54), so the result runs from (-5, -5) to (108.54, 58.54).
            return new Rect(top_left, bottom_right);
        }
    }
}
