/*
 * Declares a class with only a public parameterless constructor whose body is empty; it holds no
 * fields, properties or behavior of its own.
 */
using ixdeMex.Framework.WPF.Controls;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Threading;
using System.Windows.Automation.Provider;

namespace ixdeMex.Framework.WPF
{
    public class VirtualizingTreeViewItem
    {

        public VirtualizingTreeViewItem()
        {
        }
    }
}
