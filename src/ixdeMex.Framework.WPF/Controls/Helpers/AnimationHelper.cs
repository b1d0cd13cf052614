/*
 * Turns a Storyboard run into an awaitable Task that finishes when the storyboard raises
 * Completed.
 */
using System;
using System.Threading.Tasks;
using System.Windows.Media.Animation;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    public static class AnimationHelper
    {
        public static Task BeginAsync(Storyboard sb)
        {
            var tcs = new TaskCompletionSource<object>();

            EventHandler completedEvent = null;
            completedEvent = (s, o) =>
            {
                // Detaching first keeps a later run of this storyboard from setting the same
                // task's result again.
                sb.Completed -= completedEvent;
                tcs.SetResult(null);
            };
            sb.Completed += completedEvent;
            sb.Begin();

            return tcs.Task;
        }
    }
}
