/*
 * Three ready-made behaviors, each passing one standard application command (Paste, Cut or Copy)
 * to the shared base, which routes it to the bound Command.
 */
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class PasteCommandBehavior : ClipboardCommandBehaviorBase
    {
        public PasteCommandBehavior()
            : base(ApplicationCommands.Paste)
        { }
    }

    public class CutCommandBehavior : ClipboardCommandBehaviorBase
    {
        public CutCommandBehavior()
            : base(ApplicationCommands.Cut)
        { }
    }

    public class CopyCommandBehavior : ClipboardCommandBehaviorBase
    {
        public CopyCommandBehavior()
            : base(ApplicationCommands.Copy)
        { }
    }
}
