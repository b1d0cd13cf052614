namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// When a tile toolbar is active.
    /// </summary>
    public enum TileViewItemToolbarActiveMode
    {
        Explicit
    }
}
