using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// An element that sizes itself after another control while it is set (see DropSeparator).
    /// </summary>
    public interface IHasReferenceControl
    {
        void SetReferenceControl(Control ctrl);

        void ClearReferenceControl();
    }
}
