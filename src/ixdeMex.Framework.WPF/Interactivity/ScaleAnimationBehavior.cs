/*
 * Grows the element by a fixed number of pixels while IsEnabled is true and returns it to normal
 * size when IsEnabled turns false. It does this by animating a ScaleTransform installed as the
 * RenderTransform. A fresh Storyboard is built and started on every IsEnabled change and every
 * size change. The target scales come from the element's current ActualWidth and ActualHeight, so
 * the pixel growth stays the same whatever the size. Origin sets the point the element grows from.
 */
using System;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    ///     Scales an element either in- or outwards.
    /// </summary>
    public class ScaleAnimationBehavior : Behavior<FrameworkElement>
    {
        public static DependencyProperty OriginProperty = DependencyProperty.Register(nameof(Origin), typeof(Point), typeof(ScaleAnimationBehavior),
                                                                                      new FrameworkPropertyMetadata(new Point(0.5, 0.5), (d, e) => ((ScaleAnimationBehavior) d).UpdateOrigin()));

        /// <summary>
        /// IsEnabled changes call PlayAnimation even before attaching; it returns early while
        /// AssociatedObject is null.
        /// </summary>
        public static DependencyProperty IsEnabledProperty = DependencyProperty.Register(nameof(IsEnabled), typeof(bool), typeof(ScaleAnimationBehavior),
                                                                                         new FrameworkPropertyMetadata(false, (d, e) => ((ScaleAnimationBehavior) d).IsEnabledUpdated()));

        public static DependencyProperty DurationProperty = DependencyProperty.Register(nameof(Duration), typeof(TimeSpan), typeof(ScaleAnimationBehavior),
                                                                                        new FrameworkPropertyMetadata(TimeSpan.FromMilliseconds(200), (d, e) => ((ScaleAnimationBehavior) d).ResetAnimation()));

        public static DependencyProperty ScaleXPixelsProperty = DependencyProperty.Register(nameof(ScaleXPixels), typeof(double), typeof(ScaleAnimationBehavior),
                                                                                            new FrameworkPropertyMetadata(10d, (d, e) => ((ScaleAnimationBehavior) d).ResetAnimation()));

        public static DependencyProperty ScaleYPixelsProperty = DependencyProperty.Register(nameof(ScaleYPixels), typeof(double), typeof(ScaleAnimationBehavior),
                                                                                            new FrameworkPropertyMetadata(10d, (d, e) => ((ScaleAnimationBehavior) d).ResetAnimation()));

        /// <summary>
        /// Every storyboard targets this one transform, so a new storyboard takes over from
        /// wherever the previous one left the scale.
        /// </summary>
        private readonly ScaleTransform _RenderTransform;

        public ScaleAnimationBehavior()
        {
            _RenderTransform = new ScaleTransform();
        }

        /// <summary>
        ///     Determines the point where the animation scales in direction to.
        /// 	This uses percentage values.
        /// </summary>
        public Point Origin
        {
            get { return (Point) GetValue(OriginProperty); }
            set { SetValue(OriginProperty, value); }
        }

        /// <summary>
        ///     Determines whether the element is scaled in or out.
        /// </summary>
        public bool IsEnabled
        {
            get { return (bool) GetValue(IsEnabledProperty); }
            set { SetValue(IsEnabledProperty, value); }
        }

        private void IsEnabledUpdated()
        {
            PlayAnimation();
        }

        /// <summary>
        ///     Determines how long it takes to finish the animation.
        /// </summary>
        public TimeSpan Duration
        {
            get { return (TimeSpan) GetValue(DurationProperty); }
            set { SetValue(DurationProperty, value); }
        }

        /// <summary>
        ///     Determines the pixels to scale.
        /// </summary>
        public double ScaleXPixels
        {
            get { return (double) GetValue(ScaleXPixelsProperty); }
            set { SetValue(ScaleXPixelsProperty, value); }
        }

        /// <summary>
        ///     Determines the pixels to scale.
        /// </summary>
        public double ScaleYPixels
        {
            get { return (double) GetValue(ScaleYPixelsProperty); }
            set { SetValue(ScaleYPixelsProperty, value); }
        }

        /// <inheritdoc />
        protected override void OnAttached()
        {
            base.OnAttached();
            AssociatedObject.RenderTransform = _RenderTransform;
            // Nothing plays on attach; the first animation waits for a size change or an IsEnabled
            // change.
            UpdateOrigin();
            AssociatedObject.SizeChanged += OnAssociatedObjectSizeChanged;
        }

        /// <inheritdoc />
        protected override void OnDetaching()
        {
            AssociatedObject.SizeChanged -= OnAssociatedObjectSizeChanged;
            base.OnDetaching();
        }

        private void OnAssociatedObjectSizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Size changes recompute the scales so the growth stays ScaleXPixels and ScaleYPixels
            // at the new size.
            PlayAnimation();
        }

        private void UpdateOrigin()
        {
            if (AssociatedObject != null)
            {
                AssociatedObject.RenderTransformOrigin = Origin;
            }
        }


        private void PlayAnimation()
        {
            // A zero width or height is skipped because GetScalePercentage divides by the
            // dimension.
            if ((AssociatedObject != null) && (AssociatedObject.ActualWidth != 0) && (AssociatedObject.ActualHeight != 0))
            {
                var storyboard = BuildStoryboard();

                // ReSharper disable once PossibleNullReferenceException
                storyboard?.Begin();
            }
        }

        private Storyboard BuildStoryboard()
        {
            var storyboard = new Storyboard();

            // Duration is set on both the storyboard and each animation, so the storyboard ends
            // when the animations do.
            storyboard.Duration = Duration;

            // Example: ActualWidth 100 and ScaleXPixels 10 give ScaleX 1.1, so the rendered width
            // reaches 110 px; a 200 px wide element with the same setting gets 1.05.
            var scaleX = GetScalePercentage(AssociatedObject.ActualWidth, ScaleXPixels);
            var scaleY = GetScalePercentage(AssociatedObject.ActualHeight, ScaleYPixels);

            var animationX = BuildAnimation(scaleX, ScaleTransform.ScaleXProperty);
            var animationY = BuildAnimation(scaleY, ScaleTransform.ScaleYProperty);

            storyboard.Children.Add(animationX);
            storyboard.Children.Add(animationY);

            return storyboard;
        }

        private double GetScalePercentage(double dimension, double amount)
        {
            double scalePercentage;

            if (IsEnabled)
            {
                // The ratio of new size to old size; a negative amount shrinks the element
                // instead, e.g. -10 on 100 gives 0.9.
                scalePercentage = (dimension + amount) / dimension;
            }
            else
            {
                // When disabled, the target is always the natural scale, whatever the pixel
                // settings are.
                scalePercentage = 1.0;
            }

            return scalePercentage;
        }

        private DoubleAnimation BuildAnimation(double animateTo, DependencyProperty prop)
        {
            var ease = new QuarticEase();

            // QuarticEase in EaseIn mode starts slowly when growing; EaseOut ends slowly when
            // shrinking back.
            if (IsEnabled)
            {
                ease.EasingMode = EasingMode.EaseIn;
            }
            else
            {
                ease.EasingMode = EasingMode.EaseOut;
            }

            // No From is set, so each animation starts at the transform's current scale, and a
            // reversal mid-animation continues smoothly from there.
            var animation = new DoubleAnimation
                            {
                                Duration = Duration,
                                To = animateTo,
                                EasingFunction = ease
                            };

            Storyboard.SetTarget(animation, _RenderTransform);
            Storyboard.SetTargetProperty(animation, new PropertyPath(prop));
            // Frozen after the target properties are set, because a frozen timeline cannot take
            // them.
            animation.Freeze();

            return animation;
        }

        private void ResetAnimation()
        {
        }
    }
}
