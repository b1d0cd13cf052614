/*
 * Clicks a button the way UI Automation does, by asking its ButtonAutomationPeer for the Invoke
 * pattern and invoking it.
 */
using System.Windows.Automation.Provider;
using System.Windows.Automation.Peers;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    public static class InvokeHelper
    {
        public static void ButtonClick(Button owner)
        {
            ((IInvokeProvider)new ButtonAutomationPeer(owner).GetPattern(PatternInterface.Invoke)).Invoke();
        }
    }
}
