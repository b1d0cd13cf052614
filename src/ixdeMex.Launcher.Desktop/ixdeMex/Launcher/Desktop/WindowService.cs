/*
 * Wraps one framework Window behind IWindowService. It translates between the service's
 * WindowState values and WPF's window state combined with the control's IsFullscreen flag.
 * Position, size, visibility and close calls are passed straight through to the wrapped window.
 */
using ixdeMex.Framework.WPF.Controls;
using ixdeMex.Launcher.Services;
using System;
using Application = System.Windows.Application;
using Window = ixdeMex.Framework.WPF.Controls.Window;

namespace ixdeMex.Launcher.Desktop
{
    public class WindowService : IWindowService
    {
        private readonly Window _Window;

        /// <summary>
        /// Rejecting null here lets every member use _Window without further checks.
        /// </summary>
        public WindowService(Window window)
        {
            if (window == null)
                throw new ArgumentNullException(nameof(window));

            _Window = window;
        }


        /// <summary>
        /// IsFullscreen is checked first, so a fullscreen window reports Fullscreen whatever its
        /// WPF state. Any WPF state other than Minimized or Normal reports Maximized.
        /// </summary>
        public WindowState State
        {
            get
            {
                if (_Window.IsFullscreen)
                {
                    return WindowState.Fullscreen;
                }
                else if (_Window.WindowState == System.Windows.WindowState.Minimized)
                {
                    return WindowState.Minimized;
                }
                else if (_Window.WindowState == System.Windows.WindowState.Normal)
                {
                    return WindowState.Restored;
                }
                else
                {
                    return WindowState.Maximized;
                }
            }
            // Each branch except Fullscreen clears IsFullscreen before setting the WPF state,
            // while Fullscreen leaves the WPF state untouched. Any value not listed, Maximized
            // included, falls to the default and maximizes.
            set
            {
                switch (value)
                {
                    case WindowState.Minimized:
                        _Window.IsFullscreen = false;
                        _Window.WindowState = System.Windows.WindowState.Minimized;
                        break;
                    case WindowState.Restored:
                        _Window.IsFullscreen = false;
                        _Window.WindowState = System.Windows.WindowState.Normal;
                        break;
                    case WindowState.Fullscreen:
                        _Window.IsFullscreen = true;
                        break;
                    default:
                        _Window.IsFullscreen = false;
                        _Window.WindowState = System.Windows.WindowState.Maximized;
                        break;
                }
            }
        }
        public double Left { get => _Window.Left; set => _Window.Left = value; }

        public double Top { get => _Window.Top; set => _Window.Top = value; }

        public double Width { get => _Window.Width; set => _Window.Width = value; }

        public double Height { get => _Window.Height; set => _Window.Height = value; }

        /// <summary>
        /// Show and Hide mirror each other on Visibility and ShowInTaskbar; only Show also sets
        /// IsActivated.
        /// </summary>
        public void Show()
        {
            _Window.Visibility = System.Windows.Visibility.Visible;
            _Window.ShowInTaskbar = true;
            _Window.IsActivated = true;
        }

        public void Hide()
        {
            _Window.Visibility = System.Windows.Visibility.Hidden;
            _Window.ShowInTaskbar = false;
        }

        public void Close()
        {
            _Window.Close();
        }
    }
}
