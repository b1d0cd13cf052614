namespace ixdeMex.Framework.WPF.Win32
{
    /// <summary>
    /// Attribute identifiers for DwmSetWindowAttribute. The value is fixed by the system API and
    /// must not be renumbered.
    /// </summary>
    public enum DWMWINDOWATTRIBUTE
    {
        /// <summary>
        /// [set] Controls the policy that rounds top-level window corners
        /// </summary>
        DWMWA_WINDOW_CORNER_PREFERENCE = 33
    }
}
