/*
 * Turns the input-handling interface into a set of overridable hooks on a FrameworkElement. Each
 * interface member is implemented explicitly and passes its sender and event arguments unchanged
 * to a protected virtual method of the same name with an empty body. A subclass overrides only the
 * events it cares about, and the rest do nothing.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public class FrameworkElementInputEventHandler : System.Windows.FrameworkElement, IInputEventHandler
    {

        // KeyboardEventArgs
        protected virtual void HandleKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
        }
        /// <summary>
        /// As an explicit implementation, this is reachable from outside only through an
        /// IInputEventHandler reference, and it always lands on the most-derived override of
        /// HandleKeyDown.
        /// </summary>
        void IInputEventHandler.HandleKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            HandleKeyDown(sender, e);
        }
        
        protected virtual void HandleKeyUp(object sender, System.Windows.Input.KeyEventArgs e)
        {
        }
        void IInputEventHandler.HandleKeyUp(object sender, System.Windows.Input.KeyEventArgs e)
        {
            HandleKeyUp(sender, e);
        }

        
        // MouseButtonEventArgs
        protected virtual void HandleMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
        }
        /// <summary>
        /// Click, down and up are separate hooks that share MouseButtonEventArgs. This class raises
        /// none of them itself, so whatever calls through the interface decides when each one
        /// fires.
        /// </summary>
        void IInputEventHandler.HandleMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            HandleMouseDown(sender, e);
        }
        
        protected virtual void HandleMouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
        }
        void IInputEventHandler.HandleMouseUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            HandleMouseUp(sender, e);
        }

        // MouseEventArgs
        protected virtual void HandleMouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
        }
        void IInputEventHandler.HandleMouseEnter(object sender, System.Windows.Input.MouseEventArgs e)
        {
            HandleMouseEnter(sender, e);
        }        

        protected virtual void HandleMouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
        }
        void IInputEventHandler.HandleMouseLeave(object sender, System.Windows.Input.MouseEventArgs e)
        {
            HandleMouseLeave(sender, e);
        }

        protected virtual void HandleMouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
        }
        void IInputEventHandler.HandleMouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            HandleMouseMove(sender, e);
        }
        
        // MouseWheelEventArgs
        protected virtual void HandleMouseWheel(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
        }
        /// <summary>
        /// Passes the call to HandleMouseWheel, which does nothing unless a subclass overrides it.
        /// </summary>
        void IInputEventHandler.HandleMouseWheel(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            HandleMouseWheel(sender, e);
        }
        
        // MouseButtonEventArgs
        protected virtual void HandleMouseClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
        }
        void IInputEventHandler.HandleMouseClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            HandleMouseClick(sender, e);
        }
        
        protected virtual void HandleMouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
        }
        /// <summary>
        /// Double-click has its own hook apart from HandleMouseClick, so a subclass that overrides
        /// only HandleMouseClick gets no calls for double-clicks through this member.
        /// </summary>
        void IInputEventHandler.HandleMouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            HandleMouseDoubleClick(sender, e);
        }
    }
}
