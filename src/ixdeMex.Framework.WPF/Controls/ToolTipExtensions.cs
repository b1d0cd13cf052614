using System.Windows.Controls;




namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Helper class to assist with updating the tootip position.
    /// </summary>
    public static class ToolTipExtensions
    {
        /// <summary>
        /// Forces an update of the ToolTip
        /// </summary>
        /// <param name="target">The ToolTip to target for the update</param>
        public static void UpdatePosition(ToolTip target)
        {
            var cached = target.HorizontalOffset;
            // Changing the offset and restoring it makes the tooltip recompute its placement,
            // leaving the final offset unchanged.
            target.HorizontalOffset = cached + 0.001;
            target.HorizontalOffset = cached;
        }

    }  // end of class
}// end of namespace
