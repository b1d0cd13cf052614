using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// The library's window base. Adds a fullscreen flag on top of WindowState and a settable
    /// activation flag, both of which the launcher's window service reads and writes.
    /// </summary>
    public class Window : System.Windows.Window
    {
        public static readonly DependencyProperty IsFullscreenProperty = DependencyProperty.Register(nameof(IsFullscreen), typeof(bool), typeof(Window), new PropertyMetadata(false, OnIsFullscreenChanged));

        private WindowStyle _RestoreStyle;
        private ResizeMode _RestoreResizeMode;
        private WindowState _RestoreState;

        /// <summary>
        /// True shows the window borderless over the whole screen; false brings back the style,
        /// resize mode and state it had before.
        /// </summary>
        public bool IsFullscreen
        {
            get => (bool)GetValue(IsFullscreenProperty);
            set => SetValue(IsFullscreenProperty, value);
        }

        /// <summary>
        /// Reads whether the window is active; setting it to true brings the window to the front
        /// and activates it.
        /// </summary>
        public bool IsActivated
        {
            get => IsActive;
            set
            {
                if (value)
                {
                    Activate();
                }
            }
        }

        private static void OnIsFullscreenChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var window = (Window)d;
            if ((bool)e.NewValue)
            {
                window._RestoreStyle = window.WindowStyle;
                window._RestoreResizeMode = window.ResizeMode;
                window._RestoreState = window.WindowState;
                // The state goes to Normal first, so that a window that is already maximized is
                // maximized again without its border.
                window.WindowState = WindowState.Normal;
                window.WindowStyle = WindowStyle.None;
                window.ResizeMode = ResizeMode.NoResize;
                window.WindowState = WindowState.Maximized;
            }
            else
            {
                window.WindowStyle = window._RestoreStyle;
                window.ResizeMode = window._RestoreResizeMode;
                window.WindowState = window._RestoreState;
            }
        }
    }
}
