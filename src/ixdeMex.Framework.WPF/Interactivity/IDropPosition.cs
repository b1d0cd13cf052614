using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// An element that maps a drop point to its own position (see DropTrigger).
    /// </summary>
    public interface IDropPosition
    {
        Point GetPosition(Point pos);
    }
}
