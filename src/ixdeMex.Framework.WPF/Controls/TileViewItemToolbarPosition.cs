namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// The corner of a tile its toolbar is placed in.
    /// </summary>
    public enum TileViewItemToolbarPosition
    {
        TopLeft,
        TopRight,
        BottomLeft,
        BottomRight
    }
}
