using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// A drop action that tells whether it accepts the dragged data; DropTrigger asks its actions.
    /// </summary>
    public interface ICanDrop
    {
        bool CanDrop(IDataObject data);
    }
}
