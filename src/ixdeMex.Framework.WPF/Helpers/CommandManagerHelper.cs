/*
 * Registers a routed command handler at class level, so it applies to every instance of the given
 * type rather than to one element's CommandBindings.
 */
using System;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Helpers
{
    public sealed class CommandManagerHelper
    {
        public CommandManagerHelper()
        {

        }

        /// <summary>
        /// targetType, cmd and executedHandler are required; canExecuteHandler may be omitted.
        /// </summary>
        public static void RegisterCommand( Type targetType, RoutedCommand cmd, ExecutedRoutedEventHandler executedHandler, CanExecuteRoutedEventHandler canExecuteHandler = null )
        {
            if ( targetType == null )
            {
                throw new ArgumentNullException( nameof( targetType ) );
            }
            if ( cmd == null )
            {
                throw new ArgumentNullException( nameof( cmd ) );
            }
            if ( executedHandler == null )
            {
                throw new ArgumentNullException( nameof( executedHandler ) );
            }

            CommandBinding command = null;
            // Without a CanExecute handler the two-argument CommandBinding is used, so only the
            // Executed handler is attached.
            if ( canExecuteHandler != null )
            {
                command = new CommandBinding( cmd, executedHandler, canExecuteHandler );
            }
            else
            {
                command = new CommandBinding( cmd, executedHandler );
            }

            CommandManager.RegisterClassCommandBinding( targetType, command );
        }
    }
}
