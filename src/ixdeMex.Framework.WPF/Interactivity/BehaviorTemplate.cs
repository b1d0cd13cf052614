/*
 * A list of behaviors with no members of its own.
 */
using System.Collections.Generic;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class BehaviorTemplate : List<Behavior>
    {
    }
}
