/*
 * Makes the element pulse by animating a ScaleTransform that it installs as the element's
 * RenderTransform. Each relevant property change rebuilds one Storyboard holding two identical
 * key-frame animations, one for ScaleX and one for ScaleY. The animations hold TimesBeforeInterval
 * pulses, each rising to ScalePercent in the first half of Duration and falling back to 1.0 in the
 * second half. The storyboard is lengthened by Interval so the element rests between groups of
 * pulses. Origin changes only move the RenderTransformOrigin and leave the animation running.
 */
using System;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    ///     Scales an object in- and outwards repeatedly.
    /// </summary>
    public class PulseAnimationBehavior : Behavior<FrameworkElement>
    {
        /// <summary>
        /// Callbacks fire even before attaching; UpdateOrigin and UpdateAnimation do nothing until
        /// AssociatedObject is set.
        /// </summary>
        public static DependencyProperty OriginProperty = DependencyProperty.Register(nameof(Origin), typeof(Point), typeof(PulseAnimationBehavior), new FrameworkPropertyMetadata(new Point(0.5, 0.5), (d, e) => ((PulseAnimationBehavior) d).UpdateOrigin()));

        public static DependencyProperty DurationProperty = DependencyProperty.Register(nameof(Duration), typeof(TimeSpan), typeof(PulseAnimationBehavior),
                                                                                        new FrameworkPropertyMetadata(TimeSpan.FromSeconds(1), (d, e) => ((PulseAnimationBehavior) d).UpdateAnimation()));

        public static DependencyProperty RepeatBehaviorProperty = DependencyProperty.Register(nameof(RepeatBehavior), typeof(RepeatBehavior), typeof(PulseAnimationBehavior),
                                                                                               new FrameworkPropertyMetadata(RepeatBehavior.Forever, (d, e) => ((PulseAnimationBehavior) d).UpdateAnimation()));

        /// <summary>
        /// Used as the scale factor itself, so the default 1.15 grows the element to 115% at each
        /// pulse peak.
        /// </summary>
        public static DependencyProperty ScalePercentProperty = DependencyProperty.Register(nameof(ScalePercent), typeof(double), typeof(PulseAnimationBehavior),
                                                                                            new FrameworkPropertyMetadata(1.15, (d, e) => ((PulseAnimationBehavior) d).UpdateAnimation()));

        public static DependencyProperty IntervalProperty = DependencyProperty.Register(nameof(Interval), typeof(TimeSpan), typeof(PulseAnimationBehavior),
                                                                                        new FrameworkPropertyMetadata(TimeSpan.FromSeconds(0), (d, e) => ((PulseAnimationBehavior) d).UpdateAnimation()));

        /// <summary>
        /// Number of pulses per cycle; values of 0 or less leave the key-frame animations with no
        /// frames.
        /// </summary>
        public static DependencyProperty TimesBeforeIntervalProperty = DependencyProperty.Register(nameof(TimesBeforeInterval), typeof(int), typeof(PulseAnimationBehavior),
                                                                                                   new FrameworkPropertyMetadata(1, (d, e) => ((PulseAnimationBehavior) d).UpdateAnimation()));

        /// <summary>
        /// Shared by every storyboard rebuild; its ScaleX and ScaleY are the animated values.
        /// </summary>
        private readonly ScaleTransform _RenderTransform;
        private readonly Storyboard _Storyboard;

        public PulseAnimationBehavior()
        {
            _RenderTransform = new ScaleTransform();
            _Storyboard = new Storyboard();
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
        ///     Determines how long it takes until the animation relapses.
        /// </summary>
        public TimeSpan Duration
        {
            get { return (TimeSpan) GetValue(DurationProperty); }
            set { SetValue(DurationProperty, value); }
        }

        /// <summary>
        ///     Determines how often the animation is played.
        /// </summary>
        public RepeatBehavior RepeatBehavior
        {
            get { return (RepeatBehavior) GetValue(RepeatBehaviorProperty); }
            set { SetValue(RepeatBehaviorProperty, value); }
        }

        /// <summary>
        ///     Determines how much <see cref="AssociatedObject" /> should be scaled.
        /// </summary>
        public double ScalePercent
        {
            get { return (double) GetValue(ScalePercentProperty); }
            set { SetValue(ScalePercentProperty, value); }
        }

        /// <summary>
        ///     Determines how much time between two animation cycles.
        /// </summary>
        public TimeSpan Interval
        {
            get { return (TimeSpan) GetValue(IntervalProperty); }
            set { SetValue(IntervalProperty, value); }
        }

        public int TimesBeforeInterval
        {
            get { return (int) GetValue(TimesBeforeIntervalProperty); }
            set { SetValue(TimesBeforeIntervalProperty, value); }
        }

        /// <inheritdoc />
        protected override void OnAttached()
        {
            base.OnAttached();
            // Replaces any RenderTransform the element already had.
            AssociatedObject.RenderTransform = _RenderTransform;
            UpdateOrigin();
            // Applies the property values set before attaching, since their callbacks returned
            // early.
            UpdateAnimation();
        }

        /// <inheritdoc />
        protected override void OnDetaching()
        {
            // Stops the pulse; the ScaleTransform stays on the element.
            _Storyboard.Stop();
            base.OnDetaching();
        }

        private void UpdateOrigin()
        {
            if (AssociatedObject != null)
            {
                AssociatedObject.RenderTransformOrigin = Origin;
            }
        }

        private void UpdateAnimation()
        {
            if (AssociatedObject != null)
            {
                var duration = Duration;

                // Example: Duration 1 s, TimesBeforeInterval 3 and Interval 2 s give 3 s of pulses
                // plus 2 s of rest, so the storyboard lasts 5 s per repeat.
                if (TimesBeforeInterval > 1)
                {
                    duration = TimeSpan.FromTicks(Duration.Ticks * TimesBeforeInterval);
                }

                // The key-frame animations end at the last pulse and hold 1.0 until the
                // storyboard's Duration expires, which produces the rest period.
                _Storyboard.Duration = duration + Interval;
                _Storyboard.RepeatBehavior = RepeatBehavior;
                UpdateStoryboard(_Storyboard);
                // Begin starts from the beginning, so every property change restarts the pulse.
                _Storyboard.Begin();
            }
        }

        private void UpdateStoryboard(Storyboard board)
        {
            // Stops first so the old animations no longer drive the transform once they are
            // cleared.
            board.Stop();
            board.Children.Clear();

            var animationX = CreateAnimation(_RenderTransform, ScaleTransform.ScaleXProperty);
            var animationY = CreateAnimation(_RenderTransform, ScaleTransform.ScaleYProperty);

            board.Children.Add(animationX);
            board.Children.Add(animationY);
        }

        private AnimationTimeline CreateAnimation(DependencyObject target, DependencyProperty targetProperty)
        {
            var animation = new DoubleAnimationUsingKeyFrames();
            // Each pulse peaks halfway through its Duration slot; with 1 s, half is 0.5 s.
            var half = TimeSpan.FromTicks((long) Math.Round(Duration.Ticks * 0.5));

            for (var i = 1; i <= TimesBeforeInterval; i++)
            {
                // For pulse i, the peak is at i*Duration - half and the return to 1.0 is at
                // i*Duration. With 1 s and i = 2, those are 1.5 s and 2 s.
                var cycleEnd = TimeSpan.FromTicks(Duration.Ticks * i);
                var scaleUp = KeyTime.FromTimeSpan(cycleEnd - half);
                var scaleDown = KeyTime.FromTimeSpan(cycleEnd);

                // EaseIn on the rise and EaseOut on the fall make the scale change slowly near 1.0
                // and quickly near the peak.
                animation.KeyFrames.Add(new EasingDoubleKeyFrame(ScalePercent, scaleUp, new ExponentialEase {EasingMode = EasingMode.EaseIn}));
                animation.KeyFrames.Add(new EasingDoubleKeyFrame(1.0, scaleDown, new ExponentialEase {EasingMode = EasingMode.EaseOut}));
            }

            Storyboard.SetTarget(animation, target);
            Storyboard.SetTargetProperty(animation, new PropertyPath(targetProperty));
            // Frozen after targeting, because Storyboard.SetTarget sets attached properties that a
            // frozen timeline would reject.
            animation.Freeze();

            return animation;
        }
    }
}
