/*
 * Implements ICommand so that each CanExecuteChanged subscriber is kept in a weak-reference
 * handler list and is also added to CommandManager.RequerySuggested. RaiseCanExecuteChanged asks
 * WPF to requery and then calls the listed handlers directly.
 */
using System;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Commands
{
    /// <summary>
    /// A base command whose CanExecuteChanged is raised through CommandManager.RequerySuggested
    /// or manually by RaiseCanExecuteChanged().
    /// </summary>
    public abstract partial class CommandBase : ICommand
    {
        protected CommandBase()
        {
        }

        public void RaiseCanExecuteChanged()
        {
            OnCanExecuteChanged();
        }

        public event EventHandler CanExecuteChanged
        {
            add
            {
                WeakEventHandlerManager.AddWeakReferenceHandler(ref _canExecuteChangedHandlers, value, 2);
                CommandManager.RequerySuggested += value;
            }
            remove
            {
                // Removal must undo both registrations made in add, or the handler keeps being
                // called through RequerySuggested.
                WeakEventHandlerManager.RemoveWeakReferenceHandler(_canExecuteChangedHandlers, value);
                CommandManager.RequerySuggested -= value;
            }
        }

        private void OnCanExecuteChanged()
        {
            CommandManager.InvalidateRequerySuggested();
            WeakEventHandlerManager.CallWeakReferenceHandlers(this, _canExecuteChangedHandlers);
        }
    }
}
