namespace ixdeMex.Framework.WPF.Win32
{
    /// <summary>
    /// Values passed with DWMWA_WINDOW_CORNER_PREFERENCE. The numbers must stay as they are,
    /// because the system reads them as raw integers.
    /// </summary>
    public enum DWM_WINDOW_CORNER_PREFERENCE
    {
        /// <summary>
        /// Let the system decide whether or not to round window corners
        /// </summary>
        DWMWCP_DEFAULT = 0,
        /// <summary>
        /// Never round window corners
        /// </summary>
        DWMWCP_DONOTROUND = 1,
        /// <summary>
        /// Round the corners if appropriate
        /// </summary>
        DWMWCP_ROUND = 2,
        /// <summary>
        /// Round the corners if appropriate, with a small radius
        /// </summary>
        DWMWCP_ROUNDSMALL = 3
    }
}
