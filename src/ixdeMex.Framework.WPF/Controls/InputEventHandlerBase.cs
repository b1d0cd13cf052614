/*
 * Gives every IInputEventHandler member an empty default, so a subclass overrides only the input
 * events it cares about. Each interface method is implemented explicitly and forwards to a
 * protected virtual method of the same name. Code holding the object as IInputEventHandler, such
 * as InputEventManager, therefore reaches the subclass override. Code holding the concrete type
 * cannot call these handlers at all.
 */
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    public class InputEventHandlerBase : IInputEventHandler
    {
        protected virtual void HandleKeyDown(object sender, KeyEventArgs e)
        {
        }

        /// <summary>
        /// Explicit implementation keeps the handler off the class's public surface. It can be
        /// called only through an IInputEventHandler reference.
        /// </summary>
        void IInputEventHandler.HandleKeyDown(object sender, KeyEventArgs e)
        {
            HandleKeyDown(sender, e);
        }

        protected virtual void HandleKeyUp(object sender, KeyEventArgs e)
        {
        }

        void IInputEventHandler.HandleKeyUp(object sender, KeyEventArgs e)
        {
            HandleKeyUp(sender, e);
        }

        protected virtual void HandleMouseDown(object sender, MouseButtonEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseDown(object sender, MouseButtonEventArgs e)
        {
            HandleMouseDown(sender, e);
        }

        protected virtual void HandleMouseUp(object sender, MouseButtonEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseUp(object sender, MouseButtonEventArgs e)
        {
            HandleMouseUp(sender, e);
        }

        protected virtual void HandleMouseEnter(object sender, MouseEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseEnter(object sender, MouseEventArgs e)
        {
            HandleMouseEnter(sender, e);
        }

        protected virtual void HandleMouseLeave(object sender, MouseEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseLeave(object sender, MouseEventArgs e)
        {
            HandleMouseLeave(sender, e);
        }

        protected virtual void HandleMouseMove(object sender, MouseEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseMove(object sender, MouseEventArgs e)
        {
            HandleMouseMove(sender, e);
        }

        protected virtual void HandleMouseWheel(object sender, MouseWheelEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseWheel(object sender, MouseWheelEventArgs e)
        {
            HandleMouseWheel(sender, e);
        }

        /// <summary>
        /// InputEventManager raises this from the same mouse-up that also reaches HandleMouseUp, so
        /// an override sees both calls.
        /// </summary>
        protected virtual void HandleMouseClick(object sender, MouseButtonEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseClick(object sender, MouseButtonEventArgs e)
        {
            HandleMouseClick(sender, e);
        }

        /// <summary>
        /// Raised instead of HandleMouseClick when two mouse-ups come closer together than the
        /// system double-click time.
        /// </summary>
        protected virtual void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
        }

        void IInputEventHandler.HandleMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            HandleMouseDoubleClick(sender, e);
        }
    }
}
