using System.Windows.Controls.Primitives;



namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Helper class to assist with updating popup position.
    /// </summary>
    public static class PopupExtensions
    {
        /// <summary>
        /// Forces an update of a popup's position.
        /// </summary>
        /// <param name="target">A Popup to target with the update.</param>
        public static void UpdatePosition(Popup target)
        {
            var cached = target.HorizontalOffset;
            // Changing the offset and restoring it makes the popup recompute its placement,
            // leaving the final offset unchanged.
            target.HorizontalOffset = cached + 0.001;
            target.HorizontalOffset = cached;
        }

    }    // end of class
}// end of namespace
