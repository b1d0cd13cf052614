namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Where a drop-down menu opens its popup, relative to its button.
    /// </summary>
    public enum DropDownMenuPopupPlacement
    {
        Left,
        Center,
        Right
    }
}
