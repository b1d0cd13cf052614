using System;
using System.Collections.Generic;

namespace ixdeMex.Framework.WPF.Commands
{
    public abstract partial class CommandBase
    {
        /// <summary>
        /// The CanExecuteChanged handlers, held weakly (see WeakEventHandlerManager).
        /// </summary>
        private List<WeakReference> _canExecuteChangedHandlers;

        public abstract bool CanExecute(object parameter);

        public abstract void Execute(object parameter);
    }
}
