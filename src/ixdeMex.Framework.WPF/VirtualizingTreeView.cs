/*
 * Declares a class whose only member is a public parameterless constructor with an empty body, so
 * instances carry no state or behavior.
 */
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media.Animation;
using System.Windows.Threading;

namespace ixdeMex.Framework.WPF
{
    public class VirtualizingTreeView
    {
        public VirtualizingTreeView()
        {
        }
    }
}
