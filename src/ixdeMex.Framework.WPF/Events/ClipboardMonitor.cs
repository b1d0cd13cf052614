using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Interop;

namespace ixdeMex.Framework.WPF.Events
{
    /// <summary>
    /// A class for monitoring the Windows Clipboard
    /// </summary>
    public sealed class ClipboardMonitor
    {
        /// <summary>
        /// Win32 message ids used by the clipboard viewer chain.
        /// </summary>
        private const int WM_DRAWCLIPBOARD = 0x0308;
        private const int WM_CHANGECBCHAIN = 0x030D;

        private ClipboardMonitor() { }

        /// <summary>
        /// Returns an observable stream of clipboard updates
        /// </summary>
        public static IObservable<Unit> WhenClipboardChanged( Window win )
        {
            if ( win == null )
            {
                throw new ArgumentNullException( nameof( win ) );
            }

            // Nothing happens until subscription. Each subscription joins the viewer chain on its
            // own and leaves it when disposed.
            return Observable.Create<Unit>( observer =>
            {
                IntPtr nextClipboardViewer = IntPtr.Zero;

                var wih = new WindowInteropHelper( win );
                // Subscribe only after the window's handle exists, since the hook is attached to
                // that window's HwndSource.
                HwndSource src = HwndSource.FromHwnd( wih.Handle );
                HwndSourceHook hook = ( IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled ) =>
                {
                    switch ( msg )
                    {
                        // Sent to each viewer in the chain on every clipboard change, and once
                        // right after SetClipboardViewer. Each viewer must forward it or later
                        // viewers miss it.
                        case WM_DRAWCLIPBOARD:
                            {
                                // call back 
                                observer.OnNext( Unit.Default );

                                // Send the message to the next viewer
                                Win32.User32.SendMessage( nextClipboardViewer, checked( (uint) msg ), wParam, lParam );
                            }
                            break;

                        case WM_CHANGECBCHAIN:
                            {
                                // wParam is the window leaving the chain; lParam is the window
                                // that followed it.
                                if ( wParam == nextClipboardViewer )
                                {
                                    // The next window is removing Itself from the clipboard viewer chain
                                    // so keep track of the next window handle
                                    nextClipboardViewer = lParam;
                                }
                                else if ( nextClipboardViewer != IntPtr.Zero )
                                {
                                    // Pass the message to the next viewer
                                    Win32.User32.SendMessage( nextClipboardViewer, checked( (uint) msg ), wParam, lParam );
                                }
                            }
                            break;
                    }

                    // Returning zero without setting handled lets WPF keep processing the message.
                    return IntPtr.Zero;
                };
                // Hooked before joining the chain so the first message is not lost.
                src.AddHook( hook );

                // Insert this window into the clipboard viewer chain
                nextClipboardViewer = Win32.User32.SetClipboardViewer( src.Handle );

                return () =>
                {
                    // Remove from the Clipboard Chain...
                    Win32.User32.ChangeClipboardChain( src.Handle, nextClipboardViewer );
                    nextClipboardViewer = IntPtr.Zero;

                    // Remove the hook...
                    src.RemoveHook( hook );
                };
            } );
        }
    }
}
