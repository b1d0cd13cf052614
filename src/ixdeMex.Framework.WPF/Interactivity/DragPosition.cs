namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// What a drag follows: the dragged element itself or the mouse cursor.
    /// </summary>
    public enum DragPosition
    {
        AssociatedObject,
        Cursor
    }
}
