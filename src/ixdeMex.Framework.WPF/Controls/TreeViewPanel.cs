/*
 * Exposes VirtualizingStackPanel's protected BringIndexIntoView to code in the same assembly.
 */
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TreeViewPanel : VirtualizingStackPanel
    {
        public TreeViewPanel() : base()
        {
        }

        internal void BringIntoView(int index)
        {
            BringIndexIntoView(index);
        }
    }
}
