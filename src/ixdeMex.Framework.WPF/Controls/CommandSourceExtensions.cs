/*
 * Reads the Command held by an ICommandSource and checks or runs it with the source's
 * CommandParameter. A RoutedCommand is given an element to route from: the CommandTarget, or the
 * source itself when no target is set.
 */
using System.Windows;
using System.Windows.Input;
namespace ixdeMex.Framework.WPF.Controls
{
	public static class CommandSourceExtensions
	{
		public static bool CanExecuteCommand(ICommandSource source)
		{
			// Stays false when the source has no command.
			bool CanExecuteCommandRet = default;
			ICommand command = source.Command;
			if (command is not null)
			{
				object cmdParm = source.CommandParameter;
				IInputElement elem = source.CommandTarget;
				// If there is no target and the source is not an IInputElement, elem stays null
				// and the RoutedCommand gets no element to route from.
				if (command is RoutedCommand && elem is null)
					elem = source as IInputElement;
				if (command is RoutedCommand)
					CanExecuteCommandRet = ((RoutedCommand)command).CanExecute(cmdParm, elem);
				else
					CanExecuteCommandRet = command.CanExecute(cmdParm);
			}

			return CanExecuteCommandRet;
		}

		public static void ExecuteCommand(ICommandSource source)
		{
			ICommand command = source.Command;
			if (command is not null)
			{
				object cmdParm = source.CommandParameter;
				IInputElement elem = source.CommandTarget;
				if (command is RoutedCommand && elem is null)
					elem = source as IInputElement;
				if (command is RoutedCommand)
				{
					// Execute only runs after CanExecute returns true, so a disabled command is
					// skipped without error.
					if (((RoutedCommand)command).CanExecute(cmdParm, elem))
						((RoutedCommand)command).Execute(cmdParm, elem);
				}
				else if (command.CanExecute(cmdParm))
					command.Execute(cmdParm);
			}
		}
	}
}
