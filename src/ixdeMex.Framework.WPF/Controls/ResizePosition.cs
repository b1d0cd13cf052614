namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// The edge or corner a resize thumb drags.
    /// </summary>
    public enum ResizePosition
    {
        TopLeft,
        Top,
        TopRight,
        CenterLeft,
        CenterRight,
        BottomLeft,
        Bottom,
        BottomRight
    }
}
