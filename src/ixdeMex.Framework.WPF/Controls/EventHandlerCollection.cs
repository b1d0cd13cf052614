/*
 * Forwards WPF keyboard and mouse input to the items of a bindable collection, so that a control
 * can hand one event to a whole set of handlers. Each handler method walks the items in collection
 * order, passes the event to every item that implements IEventHandler, and stops as soon as one of
 * them marks the event handled.
 */
using ixdeMex.Framework.Core.Collections;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Implements IEventHandler itself, so one of these collections can hold another and pass
    /// events down through nested levels.
    /// </summary>
    public class EventHandlerCollection<T> : BindableCollection<T>, IEventHandler
    {
        public EventHandlerCollection()
        {
        }

        #region IEventHandler

        /// <summary>
        /// Earlier items take priority: with items A, B and C where B sets e.Handled, A and B run
        /// and C never sees the key press.
        /// </summary>
        public void HandleKeyDown(object sender, KeyEventArgs e)
        {
            // Items that do not implement IEventHandler are skipped silently, and an empty
            // collection leaves the event untouched.
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleKeyDown(sender, e);
                    // Handled is checked only after a call, so an event that arrives already
                    // handled still reaches the first capable item.
                    if (e.Handled) break;
                }
        }

        /// <summary>
        /// Follows the same first-handler-wins order as HandleKeyDown.
        /// </summary>
        public void HandleKeyUp(object sender, KeyEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleKeyUp(sender, e);
                    if (e.Handled) break;
                }
        }

        /// <summary>
        /// Mouse-button methods share one argument type but stay separate, so items can react to
        /// down, up, click, double click and drag differently.
        /// </summary>
        public void HandleMouseButtonDown(object sender, MouseButtonEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseButtonDown(sender, e);
                    // Stopping here keeps later items from acting on a press an earlier item has
                    // already consumed.
                    if (e.Handled) break;
                }
        }

        public void HandleMouseButtonUp(object sender, MouseButtonEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseButtonUp(sender, e);
                    if (e.Handled) break;
                }
        }

        public void HandleMouseClick(object sender, MouseButtonEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseClick(sender, e);
                    if (e.Handled) break;
                }
        }

        public void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseDoubleClick(sender, e);
                    if (e.Handled) break;
                }
        }

        public void HandleMouseDrag(object sender, MouseButtonEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseDrag(sender, e);
                    if (e.Handled) break;
                }
        }

        /// <summary>
        /// Enter and leave are forwarded the same way, so an item that handles enter also keeps it
        /// from every item after it.
        /// </summary>
        public void HandleMouseEnter(object sender, MouseEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseEnter(sender, e);
                    if (e.Handled) break;
                }
        }

        public void HandleMouseLeave(object sender, MouseEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseLeave(sender, e);
                    if (e.Handled) break;
                }
        }

        public void HandleMouseMove(object sender, MouseEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseMove(sender, e);
                    if (e.Handled) break;
                }
        }

        /// <summary>
        /// Wheel events follow the same order and stop rule as the others.
        /// </summary>
        public void HandleMouseWheel(object sender, MouseWheelEventArgs e)
        {
            foreach (T item in this)
                if (item is IEventHandler)
                {
                    ((IEventHandler)item).HandleMouseWheel(sender, e);
                    if (e.Handled) break;
                }
        }

        #endregion IEventHandler
    }
}
