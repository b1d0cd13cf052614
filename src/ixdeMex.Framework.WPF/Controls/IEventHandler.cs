using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Receives the input that an EventPresenter has sorted into button downs and ups, clicks,
    /// double-clicks and drags.
    /// </summary>
    public interface IEventHandler
    {
        void HandleKeyDown(object sender, KeyEventArgs e);

        void HandleKeyUp(object sender, KeyEventArgs e);

        void HandleMouseButtonDown(object sender, MouseButtonEventArgs e);

        void HandleMouseButtonUp(object sender, MouseButtonEventArgs e);

        void HandleMouseClick(object sender, MouseButtonEventArgs e);

        void HandleMouseDoubleClick(object sender, MouseButtonEventArgs e);

        void HandleMouseDrag(object sender, MouseButtonEventArgs e);

        void HandleMouseEnter(object sender, MouseEventArgs e);

        void HandleMouseLeave(object sender, MouseEventArgs e);

        void HandleMouseMove(object sender, MouseEventArgs e);

        void HandleMouseWheel(object sender, MouseWheelEventArgs e);
    }
}
