/*
 * Removes every child of type T from a panel, walking from the last index to the first so each
 * removal leaves the indices still to visit unchanged.
 */
using System.Runtime.CompilerServices;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;
namespace ixdeMex.Framework.WPF.Controls
{
    [StandardModule()]
    public static class PanelExtensions
    {
        public static void RemoveChildren<T>(this Panel panel)
        {
            for (int i = panel.Children.Count - 1; i >= 0; i -= 1)
            {
                if (panel.Children[i] is T)
                {
                    panel.Children.RemoveAt(i);
                }
            }
        }
    }
}
