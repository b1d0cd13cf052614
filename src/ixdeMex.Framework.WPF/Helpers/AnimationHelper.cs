/*
 * Turns WPF animation completion into awaitable Tasks by completing a TaskCompletionSource from
 * the Completed event.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Helpers
{
    public static class AnimationHelper
    {
        /// <summary>
        /// Begins an animation and awaits its completion.
        /// </summary>
        public static Task BeginAnimationAsync( 
            this IAnimatable animatable, 
            DependencyProperty dp, 
            AnimationTimeline animation, 
            HandoffBehavior handoff = HandoffBehavior.SnapshotAndReplace )
        {
            var source = new TaskCompletionSource<object>();
            EventHandler handler = null;
            // The handler unsubscribes itself before completing, so it does not stay attached to a
            // reused timeline and SetResult runs once. If Completed is never raised, the task
            // never completes.
            handler = delegate
            {
                animation.Completed -= handler;
                source.SetResult( null );
            };

            // Subscribing before starting means a completion cannot be missed.
            animation.Completed += handler;
            animatable.BeginAnimation( dp, animation, handoff );
            return source.Task;
        }

        public static Task BeginAsync( Storyboard storyboard )
        {
            var source = new TaskCompletionSource<object>();
            EventHandler handler = null;
            handler = delegate
            {
                storyboard.Completed -= handler;
                source.SetResult( null );
            };

            // Same pattern as BeginAnimationAsync, applied to a Storyboard started with Begin().
            storyboard.Completed += handler;
            storyboard.Begin();
            return source.Task;
        }
    }
}
