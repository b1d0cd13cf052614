/*
 * Keeps EventHandler delegates as WeakReference entries in a list the caller owns, and creates
 * that list on the first add through the ref parameter. Removing and raising both walk the list
 * from its end, so RemoveAt never shifts an entry still to be visited.
 */
using System;
using System.Collections.Generic;

namespace ixdeMex.Framework.WPF.Commands
{
    /// <summary>
    /// Keeps event handlers in a list of weak references, so that subscribing does not keep the
    /// subscriber alive. Handlers whose target was collected are dropped as the list is walked.
    /// </summary>
    internal static class WeakEventHandlerManager
    {
        public static void AddWeakReferenceHandler(ref List<WeakReference> handlers, EventHandler handler, int defaultListSize)
        {
            if (handlers == null)
            {
                // A defaultListSize of zero or less gives a list with the default capacity.
                handlers = defaultListSize > 0 ? new List<WeakReference>(defaultListSize) : new List<WeakReference>();
            }

            handlers.Add(new WeakReference(handler));
        }

        public static void RemoveWeakReferenceHandler(List<WeakReference> handlers, EventHandler handler)
        {
            if (handlers == null)
            {
                return;
            }

            for (int i = handlers.Count - 1; i >= 0; i--)
            {
                var existing = handlers[i].Target as EventHandler;
                // Entries whose delegate was collected go as well, and every entry equal to
                // handler is removed, so a handler added twice is removed in one call.
                if (existing == null || existing == handler)
                {
                    handlers.RemoveAt(i);
                }
            }
        }

        public static void CallWeakReferenceHandlers(object sender, List<WeakReference> handlers)
        {
            if (handlers == null)
            {
                return;
            }

            // Live handlers are copied out first, so a handler that subscribes or unsubscribes
            // while it runs doesn't change the list being walked.
            var alive = new List<EventHandler>(handlers.Count);
            for (int i = handlers.Count - 1; i >= 0; i--)
            {
                if (handlers[i].Target is EventHandler handler)
                {
                    alive.Add(handler);
                }
                else
                {
                    handlers.RemoveAt(i);
                }
            }

            // alive was filled from the end of handlers, so walking it backwards runs them in the
            // order they were added: handlers A, B, C give alive C, B, A, and the calls go A, B,
            // C.
            for (int i = alive.Count - 1; i >= 0; i--)
            {
                alive[i](sender, EventArgs.Empty);
            }
        }
    }
}
