/*
 * Declares the raw keyboard and mouse callbacks, with button presses as HandleMouseDown and
 * HandleMouseUp next to click and double-click; unlike IEventHandler it has no drag callback.
 */
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Receives the keyboard and mouse events that an InputEventManager forwards from its element.
    /// </summary>
    public interface IInputEventHandler
    {
        void HandleKeyDown(object sender, KeyEventArgs e);

        void HandleKeyUp(object sender, KeyEventArgs e);

        void HandleMouseDown(object sender, MouseButtonEventArgs e);

        void HandleMouseUp(object sender, MouseButtonEventArgs e);

        void HandleMouseEnter(object sender, MouseEventArgs e);

        void HandleMouseLeave(object sender, MouseEventArgs e);

        void HandleMouseMove(object sender, MouseEventArgs e);

        void HandleMouseWheel(object sender, MouseWheelEventArgs e);

        /// <summary>
        /// Click and double-click get the same MouseButtonEventArgs type as the down and up
        /// callbacks.
        /// </summary>
        void HandleMouseClick(object sender, MouseButtonEventArgs e);

        void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e);
    }
}
