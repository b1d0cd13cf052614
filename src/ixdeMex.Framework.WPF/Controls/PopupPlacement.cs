namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Where a control opens its drop-down popup.
    /// </summary>
    public enum PopupPlacement
    {
        BottomLeft
    }
}
