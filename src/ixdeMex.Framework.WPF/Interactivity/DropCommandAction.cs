using System;
using System.Linq;
using System.Reactive;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Utilities;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// A drag drop helper that manages drag and drop events.
    /// </summary>
    public class DropCommandAction : DropDataAction, ICommandSource, ICanDrop
    {
        /// <summary>
        /// A flag indicating that the data is being updated.
        /// </summary>
        private bool _IsUpdatingData;

        /// <summary>
        /// A cached value of the generic type ICommand
        /// </summary>
        private readonly Type _GenericICommandType;

        /// <summary>
        /// Dependency property for the dragged data.
        /// </summary>
        public static readonly DependencyProperty DataProperty =
            DependencyProperty.Register("Data", typeof(object), typeof(DropCommandAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback((d, e) => ((DropCommandAction)d).OnDataUpdated(e.OldValue, e.NewValue))));

        /// <summary>
        /// Dependency property for the command.
        /// </summary>
        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(DropCommandAction), new PropertyMetadata(null, new PropertyChangedCallback((d, e) => ((DropCommandAction)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue))));

        /// <summary>
        /// Dependency property for the command parameter.
        /// </summary>
        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.Register("CommandParameter", typeof(object), typeof(DropCommandAction), new PropertyMetadata(null));

        /// <summary>
        /// Dependency property for the command target.
        /// </summary>
        public static readonly DependencyProperty CommandTargetProperty =
            DependencyProperty.Register("CommandTarget", typeof(IInputElement), typeof(DropCommandAction), new PropertyMetadata(null));

        /// <summary>
        /// Initializes a new instance of the <see cref="DropCommandAction" /> class.
        /// </summary>
        public DropCommandAction()
        {
            // The open generic type is cached so that command changes can test against ICommand<>
            // without looking it up each time.
            _GenericICommandType = typeof(ICommand<>);
        }

        /// <summary>
        /// Gets or sets the dragged data.
        /// </summary>
        /// <value>
        /// The data being dropped.
        /// </value>
        public object Data
        {
            get => GetValue(DataProperty);
            set => SetValue(DataProperty, RuntimeHelpers.GetObjectValue(value));
        }

        /// <summary>
        /// Called when [data updated].
        /// </summary>
        protected virtual void OnDataUpdated(object oldValue, object newValue)
        {
        }

        /// <summary>
        /// Gets or sets the command.
        /// </summary>
        /// <value>
        /// The command.
        /// </value>
        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        /// <summary>
        /// Called when [command changed].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnCommandChanged(ICommand oldValue, ICommand newValue)
        {
            // Check for existing implementation of generic ICommand and clear bindings
            if (oldValue != null && oldValue.GetType().IsAssignableToGenericType(_GenericICommandType))
            {
                // A typed command set DataType, so DataType is reset when that command is
                // replaced.
                ClearValue(DataTypeProperty);
            }

            // Check for new implementation of generic ICommand and set bindings
            if (newValue != null && newValue.GetType().IsAssignableToGenericType(_GenericICommandType))
            {
                // The command's generic argument becomes DataType. SetCurrentValue changes the
                // value without removing a binding on DataType. For example, an ICommand<string>
                // limits dragged items to strings, and a file drop then passes only the first
                // path.
                Type generic_type = newValue.GetType().GetGenericParameterType(_GenericICommandType);
                SetCurrentValue(DataTypeProperty, generic_type);
            }
        }

        /// <summary>
        /// Gets or sets the command parameter.
        /// </summary>
        /// <value>
        /// The command parameter.
        /// </value>
        public object CommandParameter
        {
            get => GetValue(CommandParameterProperty);
            set => SetValue(CommandParameterProperty, RuntimeHelpers.GetObjectValue(value));
        }

        /// <summary>
        /// Gets or sets the command target.
        /// </summary>
        /// <value>
        /// The command target.
        /// </value>
        public IInputElement CommandTarget
        {
            get => (IInputElement)GetValue(CommandTargetProperty);
            set => SetValue(CommandTargetProperty, value);
        }

        /// <summary>
        /// Determines whether this instance can drop the specified data.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        public bool CanDrop(IDataObject data)
        {
            // Without a command nothing can be dropped.
            if (Command == null)
            {
                return false;
            }

            // A set CommandParameter takes priority. The drop is then judged only by the command
            // for that parameter, and the dragged content is ignored.
            if (CommandParameter != null)
            {
                return CanExecuteCommand(Command, RuntimeHelpers.GetObjectValue(CommandParameter), CommandTarget);
            }

            // Dragged items are checked before files, so a payload carrying both is handled as a
            // dragged item.
            if (data.GetDataPresent(typeof(DragBehavior)))
            {
                return CanExecuteDragBehavior(data);
            }

            if (data.GetDataPresent(DataFormats.FileDrop))
            {
                return CanExecuteFileDrop(data);
            }

            return false;
        }

        /// <summary>
        /// Determines whether this instance can execute drag behavior the specified data.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        private bool CanExecuteDragBehavior(IDataObject data)
        {
            bool canExecute = false;
            object dragData = RuntimeHelpers.GetObjectValue(data.GetData(typeof(DragBehavior)));

            if (dragData == null)
            {
                canExecute = false;
            }
            else if (DataType != null && !DataType.IsAssignableFrom(dragData.GetType()))
            {
                canExecute = false;
            }
            else
            {
                // Data holds the payload only while CanExecute runs, so a view model bound to Data
                // can inspect it. It is reset to null afterwards.
                UpdateData(RuntimeHelpers.GetObjectValue(dragData));
                canExecute = CanExecuteCommand(Command, RuntimeHelpers.GetObjectValue(dragData), CommandTarget);
                ClearData();
            }

            return canExecute;
        }

        /// <summary>
        /// Determines whether this instance can execute file drop the specified data.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        private bool CanExecuteFileDrop(IDataObject data)
        {
            // File drops are accepted when DataType is absent, string (first path) or string[]
            // (all paths). Any other DataType rejects them without asking the command.
            if (DataType == null)
            {
                return true;
            }

            if (DataType == typeof(string))
            {
                return true;
            }

            if (DataType == typeof(string[]))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Executes the command for the dropped data.
        /// </summary>
        /// <param name="parameter">The dropped data.</param>
        protected override void Invoke(object parameter)
        {
            if (parameter is IDataObject data)
            {
                if (CanDrop(data))
                {
                    // This follows the same order as CanDrop, so the branch that runs is the one
                    // that was checked.
                    if (CommandParameter != null)
                    {
                        ExecuteCommand(Command, RuntimeHelpers.GetObjectValue(CommandParameter), CommandTarget);
                    }
                    else if (data.GetDataPresent(typeof(DragBehavior)))
                    {
                        ExecuteDragBehavior(data);
                    }
                    else if (data.GetDataPresent(DataFormats.FileDrop))
                    {
                        ExecuteFileDrop(data);
                    }
                }
            }
        }

        /// <summary>
        /// Executes the drag behavior.
        /// </summary>
        /// <param name="data">The data.</param>
        private void ExecuteDragBehavior(IDataObject data)
        {
            object dragData = RuntimeHelpers.GetObjectValue(data.GetData(typeof(DragBehavior)));
            UpdateData(RuntimeHelpers.GetObjectValue(dragData));
            ExecuteCommand(Command, RuntimeHelpers.GetObjectValue(dragData), CommandTarget);
            ClearData();
        }

        /// <summary>
        /// Executes the file drop.
        /// </summary>
        /// <param name="data">The data.</param>
        private void ExecuteFileDrop(IDataObject data)
        {
            string[] dragData = (string[])data.GetData(DataFormats.FileDrop);
            // With string[] or no DataType, all paths are passed. With string only the first is
            // passed, which is null when the list is empty.
            if (DataType == null || DataType == typeof(string[]))
            {
                ExecuteCommand(Command, dragData, CommandTarget);
            }
            else
            {
                ExecuteCommand(Command, dragData.FirstOrDefault(), CommandTarget);
            }
        }

        /// <summary>
        /// Determines whether the command can execute.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="commandTarget">The command target.</param>
        /// <returns></returns>
        private bool CanExecuteCommand(ICommand command, object parameter, IInputElement commandTarget)
        {
            if (command != null)
            {
                if (command is RoutedCommand command_route)
                {
                    if (commandTarget is null)
                    {
                        // A RoutedCommand is routed from its target, so the associated element
                        // stands in when no CommandTarget is set.
                        commandTarget = AssociatedObject;
                    }

                    return command_route.CanExecute(RuntimeHelpers.GetObjectValue(parameter), commandTarget);
                }

                return command.CanExecute(RuntimeHelpers.GetObjectValue(parameter));
            }

            return false;
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="commandTarget">The command target.</param>
        public void ExecuteCommand(ICommand command, object parameter, IInputElement commandTarget)
        {
            if (command != null)
            {
                if (command is RoutedCommand command_route)
                {
                    if (commandTarget is null)
                    {
                        commandTarget = AssociatedObject;
                    }

                    // CanExecute is asked again here even after CanDrop, because ExecuteCommand is
                    // public and may be called directly.
                    if (command_route.CanExecute(RuntimeHelpers.GetObjectValue(parameter), commandTarget))
                    {
                        command_route.Execute(RuntimeHelpers.GetObjectValue(parameter), commandTarget);
                    }
                }
                else
                {
                    if (command.CanExecute(RuntimeHelpers.GetObjectValue(parameter)))
                    {
                        command.Execute(RuntimeHelpers.GetObjectValue(parameter));
                    }
                }
            }
        }

        /// <summary>
        /// Updates the data.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void UpdateData(object parameter)
        {
            _IsUpdatingData = true;
            Data = RuntimeHelpers.GetObjectValue(parameter);
            _IsUpdatingData = false;
        }

        /// <summary>
        /// Clears data.
        /// </summary>
        private void ClearData()
        {
            // Resetting Data to null keeps the bound source from holding the last payload after
            // the command has run.
            UpdateData(null);
        }
    }
}
