/*
 * Names a list of triggers; it adds nothing to List<TriggerBase> itself.
 */
using System.Collections.Generic;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class TriggerTemplate : List<TriggerBase>
    {
    }
}
