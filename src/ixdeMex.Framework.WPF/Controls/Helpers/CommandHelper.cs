/*
 * Tests and runs WPF commands the way a command source would, handling RoutedCommand separately
 * because it needs an input element to route from. CanExecuteCommandSource reads the command,
 * parameter and target from an ICommandSource, while ExecuteCommand takes them directly and
 * executes only after CanExecute succeeds. The class keeps no state, and its private constructor
 * blocks instances, so it is used only through its static members.
 */
using System.Windows;
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{

    /// <summary>
    /// Helper class for commands
    /// </summary>
    /// <remarks>
    /// based on https://github.com/icsharpcode/SharpDevelop/blob/master/src/Main/Base/Project/Commands/RunCommand.cs
    /// </remarks>
    public sealed class CommandHelper
    {

        private CommandHelper()
        {
        }

        /// <summary>
        /// True for the three WPF element kinds that can act as input elements in the visual or
        /// content tree.
        /// </summary>
        private static bool IsValidInputElement(IInputElement elem)
        {
            return elem is UIElement || elem is ContentElement || elem is UIElement3D;
        }

        /// <summary>
        /// Determines whether command is valid
        /// </summary>
        /// <param name="commandSource"></param>
        /// <returns></returns>
        public static bool CanExecuteCommandSource(ICommandSource commandSource)
        {
            var command = commandSource.Command;
            if (command == null)
            {
                return false;
            }

            var commandParameter = commandSource.CommandParameter;
            var commandTarget = commandSource.CommandTarget;
            // A routed command asks a target element whether it can run; when no explicit target
            // is set, the source itself is used if it is an IInputElement, and null otherwise.
            if (command is RoutedCommand)
            {
                if (commandTarget == null)
                {
                    commandTarget = commandSource as IInputElement;
                }

                if (((RoutedCommand)command).CanExecute(commandParameter, commandTarget))
                {
                    return true;
                }
            }
            else if (command.CanExecute(commandParameter))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Executes command
        /// </summary>
        /// <param name="source"></param>
        /// <param name="command"></param>
        /// <param name="commandParameter"></param>
        /// <returns></returns>
        public static bool ExecuteCommand(object source, ICommand command, object commandParameter)
        {
            // A null command, or a command that refuses CanExecute, yields false; true means
            // Execute actually ran.
            if (command != null)
            {
                if (command is RoutedCommand routed)
                {
                    // The source doubles as the routing target, so a source that is not an
                    // IInputElement routes with a null target.
                    if (routed.CanExecute(commandParameter, source as IInputElement))
                    {
                        routed.Execute(commandParameter, source as IInputElement);
                        return true;
                    }
                }
                else if (command.CanExecute(commandParameter))
                {
                    command.Execute(commandParameter);
                    return true;
                }
            }

            return false;
        }
    }

}
