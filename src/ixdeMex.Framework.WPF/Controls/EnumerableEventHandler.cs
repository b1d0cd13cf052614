/*
 * Sends one input event on to the IEventHandler items of a sequence. Each Handle method goes
 * through Forward, with a lambda that calls the same method on each handler and passes the
 * original sender. Items that are not IEventHandler are skipped. The sequence is walked again on
 * every event, so items added later also receive events.
 */
using System;
using System.Collections;
using System.Windows;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Passes each event to the items of a sequence that implement IEventHandler, in order, until
    /// one of them sets Handled (the same rule as EventHandlerCollection). EventPresenter uses it
    /// when its Handler is an ItemsControl or another sequence.
    /// </summary>
    public class EnumerableEventHandler : IEventHandler
    {
        /// <summary>
        /// Kept as passed, not copied, and enumerated anew on each event.
        /// </summary>
        private readonly IEnumerable _Items;

        public EnumerableEventHandler(IEnumerable items)
        {
            _Items = items;
        }

        /// <summary>
        /// Handled is checked only after each call. With three handlers where the second sets
        /// Handled, the third never runs. An event that is already Handled when it arrives still
        /// reaches the first handler.
        /// </summary>
        private void Forward<TArgs>(TArgs e, Action<IEventHandler, TArgs> handle) where TArgs : RoutedEventArgs
        {
            foreach (object item in _Items)
            {
                if (item is IEventHandler handler)
                {
                    handle(handler, e);
                    if (e.Handled)
                        return;
                }
            }
        }

        /// <summary>
        /// The lambda captures sender, so the wrapped handlers see the event's original source and
        /// not this object.
        /// </summary>
        public void HandleKeyDown(object sender, KeyEventArgs e) => Forward(e, (h, a) => h.HandleKeyDown(sender, a));

        public void HandleKeyUp(object sender, KeyEventArgs e) => Forward(e, (h, a) => h.HandleKeyUp(sender, a));

        public void HandleMouseButtonDown(object sender, MouseButtonEventArgs e) => Forward(e, (h, a) => h.HandleMouseButtonDown(sender, a));

        public void HandleMouseButtonUp(object sender, MouseButtonEventArgs e) => Forward(e, (h, a) => h.HandleMouseButtonUp(sender, a));

        public void HandleMouseClick(object sender, MouseButtonEventArgs e) => Forward(e, (h, a) => h.HandleMouseClick(sender, a));

        public void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e) => Forward(e, (h, a) => h.HandleMouseDoubleClick(sender, a));

        public void HandleMouseDrag(object sender, MouseButtonEventArgs e) => Forward(e, (h, a) => h.HandleMouseDrag(sender, a));

        public void HandleMouseEnter(object sender, MouseEventArgs e) => Forward(e, (h, a) => h.HandleMouseEnter(sender, a));

        public void HandleMouseLeave(object sender, MouseEventArgs e) => Forward(e, (h, a) => h.HandleMouseLeave(sender, a));

        public void HandleMouseMove(object sender, MouseEventArgs e) => Forward(e, (h, a) => h.HandleMouseMove(sender, a));

        public void HandleMouseWheel(object sender, MouseWheelEventArgs e) => Forward(e, (h, a) => h.HandleMouseWheel(sender, a));
    }
}
