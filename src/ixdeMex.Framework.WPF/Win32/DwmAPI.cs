using System;
using System.Runtime.InteropServices;

namespace ixdeMex.Framework.WPF.Win32
{
    /// <remarks>
    /// Documentation found here: https://msdn.microsoft.com/en-us/library/windows/desktop/aa969512(v=vs.85).aspx
    /// </remarks>
    public sealed class DwmAPI
    {
        /// <summary>
        /// A private constructor, because the class only holds static P/Invoke declarations.
        /// </summary>
        private DwmAPI()
        {
        }

        /// <summary>
        /// Sets the value of Desktop Window Manager (DWM) non-client rendering attributes for a window.
        /// </summary>
        /// <param name="hwnd">The handle to the window for which the attribute value is to be set.</param>
        /// <param name="attribute">
        /// A flag describing which value to set, specified as a value of the <see cref="DWMWINDOWATTRIBUTE"/> enumeration.
        /// </param>
        /// <param name="pvAttribute">A reference to the attribute value to set.</param>
        /// <param name="cbAttribute">The size, in bytes, of the attribute value being set via the pvAttribute parameter.</param>
        /// <remarks>
        /// Documentation here: https://msdn.microsoft.com/en-us/library/windows/desktop/aa969513(v=vs.85).aspx
        /// </remarks>
        [DllImport("dwmapi.dll", EntryPoint = "DwmSetWindowAttribute", CharSet = CharSet.Unicode, SetLastError = true)]
        internal static extern long DwmSetWindowAttribute(IntPtr hwnd,
                                                          DWMWINDOWATTRIBUTE attribute,
                                                          ref DWM_WINDOW_CORNER_PREFERENCE pvAttribute,
                                                          uint cbAttribute);
    }
}
