/*
 * Spins the element counterclockwise without end, using a RotateTransform that it installs as the
 * RenderTransform. The storyboard holds one animation of the transform's Angle and repeats
 * forever. It is rebuilt when Duration changes. UpdateAnimation starts or stops it according to
 * whether the element is visible, so hidden elements do not animate. Origin changes only move the
 * RenderTransformOrigin.
 */
using System;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    ///     Endlessly rotates the associated object when activated.
    /// </summary>
    public class RotateAnimationBehavior : Behavior<FrameworkElement>
    {
        public static DependencyProperty OriginProperty = DependencyProperty.Register(nameof(Origin), typeof(Point), typeof(RotateAnimationBehavior),
                                                                                      new FrameworkPropertyMetadata(new Point(0.5, 0.5),
                                                                                                                    (d, e) => ((RotateAnimationBehavior) d).OnOriginUpdated((Point) e.OldValue, (Point) e.NewValue)));

        public static DependencyProperty DurationProperty = DependencyProperty.Register(nameof(Duration), typeof(TimeSpan), typeof(RotateAnimationBehavior),
                                                                                        new FrameworkPropertyMetadata(TimeSpan.FromSeconds(1),
                                                                                                                      (d, e) => ((RotateAnimationBehavior) d).OnDurationUpdated((TimeSpan) e.OldValue, (TimeSpan) e.NewValue)));

        /// <summary>
        /// The Angle of this transform is the animated value; the storyboard targets it directly
        /// rather than by element name.
        /// </summary>
        private readonly RotateTransform _RenderTransform;
        private readonly Storyboard _Storyboard;

        public RotateAnimationBehavior()
        {
            _RenderTransform = new RotateTransform();
            _Storyboard = new Storyboard();
        }

        /// <summary>
        ///     Determines the point where the animation rotates around.
        /// 	This uses percentage values.
        /// </summary>
        public Point Origin
        {
            get { return (Point) GetValue(OriginProperty); }
            set { SetValue(OriginProperty, value); }
        }

        private void OnOriginUpdated(Point oldValue, Point newValue)
        {
            UpdateOrigin();
        }

        /// <summary>
        ///     Determines how long it takes until the animation repeats.
        /// </summary>
        public TimeSpan Duration
        {
            get { return (TimeSpan) GetValue(DurationProperty); }
            set { SetValue(DurationProperty, value); }
        }

        private void OnDurationUpdated(TimeSpan oldValue, TimeSpan newValue)
        {
            // Works before attaching too, because it touches only the transform and storyboard,
            // not AssociatedObject.
            UpdateStoryboard();
        }

        /// <inheritdoc />
        protected override void OnAttached()
        {
            base.OnAttached();
            // Replaces any RenderTransform the element already had.
            AssociatedObject.RenderTransform = _RenderTransform;
            UpdateOrigin();
            // The storyboard must be built before UpdateAnimation so that Begin has an animation
            // to run.
            UpdateStoryboard();
            UpdateAnimation();
            // From here on, visibility changes start and stop the rotation.
            AssociatedObject.IsVisibleChanged += OnAssociatedObjectIsVisibleChanged;
        }

        /// <inheritdoc />
        protected override void OnDetaching()
        {
            AssociatedObject.IsVisibleChanged -= OnAssociatedObjectIsVisibleChanged;
            _Storyboard.Stop();
            base.OnDetaching();
        }

        private void OnAssociatedObjectIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            UpdateAnimation();
        }

        private void UpdateAnimation()
        {
            // Stopping releases the animated Angle back to its base value, so a hidden element is
            // left unrotated.
            if ((AssociatedObject == null) || !AssociatedObject.IsVisible)
            {
                _Storyboard.Stop();
            }
            else
            {
                // Begin starts the timeline from its beginning each time the element becomes
                // visible.
                _Storyboard.Begin();
            }
        }

        private void UpdateOrigin()
        {
            if (AssociatedObject != null)
            {
                AssociatedObject.RenderTransformOrigin = Origin;
            }
        }

        private void UpdateStoryboard()
        {
            _Storyboard.Stop();
            _Storyboard.Children.Clear();
            _Storyboard.RepeatBehavior = RepeatBehavior.Forever;
            // With no From, each run goes from the base Angle of 0 to -360, one full turn against
            // the clock per Duration. The default 1 s gives 360 degrees per second.
            var animation = new DoubleAnimation {To = -360, Duration = Duration};

            Storyboard.SetTarget(animation, _RenderTransform);
            Storyboard.SetTargetProperty(animation, new PropertyPath(RotateTransform.AngleProperty));
            // Frozen after targeting, since the attached target properties cannot be set on a
            // frozen timeline.
            animation.Freeze();
            _Storyboard.Children.Add(animation);
        }
    }
}
