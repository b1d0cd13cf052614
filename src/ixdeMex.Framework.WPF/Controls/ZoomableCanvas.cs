/*
 * Plays a brief scale animation on the canvas's own ScaleTransform when the zoom level changes,
 * and reports its progress and end to the caller. Zoom aims both scale axes at oldScale / newScale
 * around the given centre and starts a storyboard. It calls the supplied callback on each
 * transform change and returns a task that completes when the storyboard ends or StopZoom is
 * called. Completion unhooks that call's handlers and resets the transform to a scale of 1,
 * leaving the canvas unscaled between zooms.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ZoomableCanvas : Canvas
    {
        public ZoomableCanvas()
        {
            var storyboard = new Storyboard();
            storyboard.Duration = TimeSpan.FromMilliseconds(20d);
            // FillBehavior.Stop drops the animated values once the storyboard ends, so the scale
            // goes back to its base value instead of holding the target.
            storyboard.FillBehavior = FillBehavior.Stop;
            _Storyboard = storyboard;
            var scaleXAnimation = new DoubleAnimation();
            scaleXAnimation.Duration = TimeSpan.FromMilliseconds(15d);
            _ScaleXAnimation = scaleXAnimation;
            var scaleYAnimation = new DoubleAnimation();
            scaleYAnimation.Duration = TimeSpan.FromMilliseconds(15d);
            _ScaleYAnimation = scaleYAnimation;
            _Transform = new ScaleTransform();
            // The base scale and both targets start at 1, so each animation runs from identity
            // toward the ratio that StartAnimation sets.
            ResetAnimation();
            Storyboard.SetTarget(_ScaleXAnimation, _Transform);
            Storyboard.SetTargetProperty(_ScaleXAnimation, new PropertyPath(ScaleTransform.ScaleXProperty));
            Storyboard.SetTarget(_ScaleYAnimation, _Transform);
            Storyboard.SetTargetProperty(_ScaleYAnimation, new PropertyPath(ScaleTransform.ScaleYProperty));
            _Storyboard.Children.Add(_ScaleXAnimation);
            _Storyboard.Children.Add(_ScaleYAnimation);
            RenderTransform = _Transform;
        }

        /// <summary>
        /// Only this class and its subclasses hold the key; other code can read and bind
        /// IsAnimating but cannot set it.
        /// </summary>
        private static readonly DependencyPropertyKey IsAnimatingPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsAnimating), typeof(bool), typeof(ZoomableCanvas), new FrameworkPropertyMetadata(false));
        public static DependencyProperty IsAnimatingProperty = IsAnimatingPropertyKey.DependencyProperty;
        public bool IsAnimating
        {
            get => Conversions.ToBoolean(GetValue(IsAnimatingProperty));
            protected set => SetValue(IsAnimatingPropertyKey, value);
        }

        private readonly Storyboard _Storyboard;
        private readonly DoubleAnimation _ScaleXAnimation;
        private readonly DoubleAnimation _ScaleYAnimation;
        private readonly ScaleTransform _Transform;
        private EventHandler _ZoomStopped;

        public Task Zoom(double newScale, double oldScale, Point center, Action<ScaleTransform> updated)
        {
            var taskSource = new TaskCompletionSource<object>();
            EventHandler transformUpdated = null;
            // The delegate is kept in a variable so the exact same instance can be removed again
            // on completion.
            transformUpdated = delegate { updated?.Invoke(_Transform); };
            EventHandler animationFinished = null;
            // One handler is attached to both Completed and _ZoomStopped, and whichever fires
            // first finishes the task. It detaches itself from both, so SetResult runs only once
            // per call.
            animationFinished = delegate
            {
                _Transform.Changed -= transformUpdated;
                _Storyboard.Completed -= animationFinished;
                _ZoomStopped -= animationFinished;
                ResetAnimation();
                taskSource.SetResult(null);
            };
            // If Zoom is called again before the last one ends, the restart leaves the earlier
            // handlers attached. One Completed or StopZoom then finishes every waiting task
            // together.
            _Transform.Changed += transformUpdated;
            _Storyboard.Completed += animationFinished;
            _ZoomStopped += animationFinished;
            StartAnimation(newScale, oldScale, center);
            return taskSource.Task;
        }

        public void StopZoom()
        {
            // The storyboard's Completed event does not fire after Stop here, so tasks from Zoom
            // that are still waiting are completed directly.
            _Storyboard.Stop();
            _ZoomStopped?.Invoke(this, EventArgs.Empty);
        }

        private void StartAnimation(double newScale, double oldScale, Point center)
        {
            _Transform.CenterX = center.X;
            _Transform.CenterY = center.Y;
            // Going from 2 to 4 aims at 0.5, halving the drawn size about the centre; going from 4
            // to 2 aims at 2.
            double change = oldScale / newScale;
            _ScaleXAnimation.To = change;
            _ScaleYAnimation.To = change;
            IsAnimating = true;
            // Stopping before Begin restarts a running storyboard from its start with the new
            // targets.
            _Storyboard.Stop();
            _Storyboard.Begin();
        }

        /// <summary>
        /// Clears IsAnimating and returns the base values and targets to 1, so the next zoom starts
        /// from an unscaled transform.
        /// </summary>
        private void ResetAnimation()
        {
            IsAnimating = false;
            _Transform.ScaleX = 1d;
            _Transform.ScaleY = 1d;
            _ScaleXAnimation.To = 1d;
            _ScaleYAnimation.To = 1d;
        }
    }
}
