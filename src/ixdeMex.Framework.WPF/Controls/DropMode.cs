namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// When a droppable list adds the dragged item: on drop, or already while it is dragged over.
    /// </summary>
    public enum DropMode
    {
        AddOnDrop,
        AddOnDragOver
    }
}
