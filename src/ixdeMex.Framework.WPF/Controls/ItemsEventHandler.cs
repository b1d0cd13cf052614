/*
 * Fans every IInputEventHandler call out to the items of a wrapped collection, so that one object
 * stands in for many handlers. Each call enumerates the collection again and keeps only the items
 * that implement IInputEventHandler. It calls them from last to first with the same sender and
 * event arguments. An empty collection, or one with no such items, makes every call do nothing.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ItemsEventHandler : IInputEventHandler
    {
        public ItemsEventHandler(IEnumerable items)
        {
            // The collection is required up front because every call enumerates it; a null fails
            // here instead of on the first event.
            if (items == null)
                throw new System.ArgumentNullException(nameof(items));
            _Items = items;
        }

        /// <summary>
        /// Reverse buffers all filtered items before yielding any, so a handler that changes the
        /// collection during dispatch does not disturb the loop. The last item in the collection is
        /// called first.
        /// </summary>
        private IEnumerable<IInputEventHandler> GetItems() => _Items.OfType<IInputEventHandler>().Reverse();

        /// <summary>
        /// This member and the other input members through HandleMouseWheel are explicit interface
        /// implementations, reachable only through an IInputEventHandler reference; the click
        /// members below are public.
        /// </summary>
        void IInputEventHandler.HandleKeyDown(object sender, KeyEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleKeyDown(sender, e);
        }

        void IInputEventHandler.HandleKeyUp(object sender, KeyEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleKeyUp(sender, e);
        }

        void IInputEventHandler.HandleMouseEnter(object sender, MouseEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseEnter(sender, e);
        }

        void IInputEventHandler.HandleMouseLeave(object sender, MouseEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseLeave(sender, e);
        }

        void IInputEventHandler.HandleMouseDown(object sender, MouseButtonEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseDown(sender, e);
        }

        void IInputEventHandler.HandleMouseUp(object sender, MouseButtonEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseUp(sender, e);
        }

        void IInputEventHandler.HandleMouseMove(object sender, MouseEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseMove(sender, e);
        }

        void IInputEventHandler.HandleMouseWheel(object sender, MouseWheelEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseWheel(sender, e);
        }

        /// <summary>
        /// Every matching item is called, because nothing checks whether an earlier one marked the
        /// event handled.
        /// </summary>
        public void HandleMouseClick(object sender, MouseButtonEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseClick(sender, e);
        }

        public void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            foreach (IInputEventHandler item in GetItems())
                item.HandleMouseDoubleClick(sender, e);
        }

        private readonly IEnumerable _Items;
    }
}
