/*
 * Turns a headered content control into a drop zone for drag-and-drop. While data is dragged over
 * it, the control sets IsDragOver and raises DragDropAction.DropScopeUpdatedEvent with Enter or
 * Leave and a can-drop flag. On drop it runs its bound command. The payload passed to the command
 * is CommandParameter when set, otherwise the data that DragDropAction.GetData extracts from the
 * drag. Without a command, the CanDrop property alone decides acceptance. Binding a generic
 * ICommand<T> sets DataType to that command's type argument.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Utilities;
using ixdeMex.Framework.WPF.Interactivity;
using Microsoft.VisualBasic.CompilerServices;
using ICommand = System.Windows.Input.ICommand;

namespace ixdeMex.Framework.WPF.Controls
{
	public class DropTarget : HeaderedContentControl, ICommandSource
	{
		// Needed for ICommand<T>
		private readonly Type _GenericICommandType;

		public DropTarget()
		{
			// OnCommandChanged tests each command's runtime type against this open generic
			// definition and reads its argument through it.
			_GenericICommandType = typeof(ICommand<>);
		}

		static DropTarget()
		{
			// Default DropTarget style
			DefaultStyleKeyProperty.OverrideMetadata(typeof(DropTarget), new FrameworkPropertyMetadata(typeof(DropTarget)));
		}

		#region Dependency Properties

		public static readonly DependencyProperty IconFillProperty = DependencyProperty.Register("IconFill", typeof(Brush), typeof(DropTarget), new PropertyMetadata());

		public Brush IconFill
		{
			get
			{
				return (Brush)GetValue(IconFillProperty);
			}
			set
			{
				SetValue(IconFillProperty, value);
			}
		}

		public static readonly DependencyProperty IconDataProperty = DependencyProperty.Register("IconData", typeof(Geometry), typeof(DropTarget));

		public Geometry IconData
		{
			get
			{
				return (Geometry)GetValue(IconDataProperty);
			}
			set
			{
				SetValue(IconDataProperty, value);
			}
		}

		/// <summary>
		/// The NaN default leaves the size unset; when bound to an element's Width or Height, WPF
		/// treats NaN as Auto.
		/// </summary>
		public static readonly DependencyProperty IconHeightProperty = DependencyProperty.Register("IconHeight", typeof(double), typeof(DropTarget), new PropertyMetadata(double.NaN));

		public double IconHeight
		{
			get
			{
				return Conversions.ToDouble(GetValue(IconHeightProperty));
			}
			set
			{
				SetValue(IconHeightProperty, value);
			}
		}

		public static readonly DependencyProperty IconWidthProperty = DependencyProperty.Register("IconWidth", typeof(double), typeof(DropTarget), new PropertyMetadata(double.NaN));

		public double IconWidth
		{
			get
			{
				return Conversions.ToDouble(GetValue(IconWidthProperty));
			}
			set
			{
				SetValue(IconWidthProperty, value);
			}
		}

		/// <summary>
		/// Consulted only when Command is null; otherwise the command's CanExecute decides in
		/// CanDropData.
		/// </summary>
		public static readonly DependencyProperty CanDropProperty = DependencyProperty.Register("CanDrop", typeof(bool), typeof(DropTarget), new FrameworkPropertyMetadata(false));

		public bool CanDrop
		{
			get
			{
				return Conversions.ToBoolean(GetValue(CanDropProperty));
			}
			set
			{
				SetValue(CanDropProperty, value);
			}
		}

		/// <summary>
		/// Binds two-way by default, so a bound source receives the true and false values the drag
		/// handlers write.
		/// </summary>
		public static readonly DependencyProperty IsDragOverProperty = DependencyProperty.Register("IsDragOver", typeof(bool), typeof(DropTarget), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

		public bool IsDragOver
		{
			get
			{
				return Conversions.ToBoolean(GetValue(IsDragOverProperty));
			}
			set
			{
				SetValue(IsDragOverProperty, value);
			}
		}

		public static readonly DependencyProperty DataTypeProperty = DependencyProperty.Register("DataType", typeof(Type), typeof(DropTarget));

		public Type DataType
		{
			get
			{
				return (Type)GetValue(DataTypeProperty);
			}
			set
			{
				SetValue(DataTypeProperty, value);
			}
		}

		/// <summary>
		/// Forwards every change of Command to OnCommandChanged so DataType follows the bound
		/// command.
		/// </summary>
		public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(DropTarget), new PropertyMetadata(null, delegate (DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			((DropTarget)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue);
		}));

		public ICommand Command
		{
			get
			{
				return (ICommand)GetValue(CommandProperty);
			}
			set
			{
				SetValue(CommandProperty, value);
			}
		}

		protected virtual void OnCommandChanged(ICommand oldValue, ICommand newValue)
		{
			// The old command's type is cleared first, so swapping ICommand<T> for a non-generic
			// command leaves no stale DataType. For example, replacing ICommand<string> with
			// ICommand<int> clears DataType and then sets it to int.
			if (oldValue != null && oldValue.GetType().IsAssignableToGenericType(_GenericICommandType))
			{
				ClearValue(DataTypeProperty);
			}
			if (newValue != null && newValue.GetType().IsAssignableToGenericType(_GenericICommandType))
			{
				Type argType = newValue.GetType().GetGenericParameterType(_GenericICommandType);
				// SetCurrentValue changes the effective value without replacing a binding or local
				// value set on DataType.
				SetCurrentValue(DataTypeProperty, argType);
			}
		}

		public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(DropTarget), new PropertyMetadata());

		public object CommandParameter
		{
			get
			{
				return GetValue(CommandParameterProperty);
			}
			set
			{
				SetValue(CommandParameterProperty, value);
			}
		}

		public static readonly DependencyProperty CommandTargetProperty = DependencyProperty.Register("CommandTarget", typeof(IInputElement), typeof(DropTarget), new PropertyMetadata());

		public IInputElement CommandTarget
		{
			get
			{
				return (IInputElement)GetValue(CommandTargetProperty);
			}
			set
			{
				SetValue(CommandTargetProperty, value);
			}
		}

		#endregion Dependency Properties

		#region Drag/Drop Event Handlers

		protected override void OnPreviewDragEnter(DragEventArgs e)
		{
			base.OnPreviewDragEnter(e);

			IsDragOver = true;
			// The Enter event carries the same can-drop answer the drop would get, computed from
			// the current drag data.
			var args = new DropScopeUpdatedRoutedEventArgs(DragDropAction.DropScopeUpdatedEvent, DropScopeUpdatedAction.Enter, CanDropData(e.Data));
			base.RaiseEvent(args);
		}

		protected override void OnPreviewDragLeave(DragEventArgs e)
		{
			base.OnPreviewDragLeave(e);
			IsDragOver = false;

			// Leave always reports false, since the data is no longer over this control.
			var args = new DropScopeUpdatedRoutedEventArgs(DragDropAction.DropScopeUpdatedEvent, DropScopeUpdatedAction.Leave, false);
			base.RaiseEvent(args);
		}

		protected override void OnPreviewDrop(DragEventArgs e)
		{
			base.OnPreviewDrop(e);

			if (Command != null)
			{
				// Uses the same parameter rule as CanDropData, so the drop judges the same payload
				// the Enter event reported on.
				object parameter = (CommandParameter == null) ? DragDropAction.GetData(e.Data) : CommandParameter;
				if (CanExecuteCommand(Command, parameter, CommandTarget))
				{
					ExecuteCommand(Command, parameter, CommandTarget);
				}
			}
			// Reset after the command runs; no Leave event is raised on a drop.
			IsDragOver = false;
		}

		#endregion

		#region Command Execution/CanExecute

		private bool CanExecuteCommand(ICommand command, object parameter, IInputElement commandTarget)
		{
			bool canExecute;
			if (command != null)
			{
				var command2 = command as RoutedCommand;
				if (command2 != null)
				{
					if (commandTarget == null)
					{
						// A RoutedCommand needs an element to route from; with no CommandTarget,
						// the route starts at this control. Only the local parameter is changed,
						// not the property.
						commandTarget = this;
					}
					canExecute = command2.CanExecute(parameter, commandTarget);
				}
				else
				{
					canExecute = command.CanExecute(parameter);
				}
			}
			else
			{
				canExecute = false;
			}
			return canExecute;
		}

		/// <summary>
		/// Checks CanExecute again itself, so a direct caller never runs a command that refuses the
		/// parameter. A null command does nothing.
		/// </summary>
		public void ExecuteCommand(ICommand command, object parameter, IInputElement commandTarget)
		{
			if (command != null)
			{
				var command2 = command as RoutedCommand;
				if (command2 != null)
				{
					if (commandTarget == null)
					{
						commandTarget = this;
					}
					if (command2.CanExecute(parameter, commandTarget))
					{
						command2.Execute(parameter, commandTarget);
					}
				}
				else if (command.CanExecute(parameter))
				{
					command.Execute(parameter);
				}
			}
		}

		/// <summary>
		/// Returns false on Enter only if a command refuses the payload, or if no command is set
		/// and CanDrop is false.
		/// </summary>
		private bool CanDropData(IDataObject data)
		{
			bool flag;
			if (Command != null)
				flag = this.CanExecuteCommand(Command, (CommandParameter == null) ? DragDropAction.GetData(data) : CommandParameter, CommandTarget);
			else
				flag = CanDrop;
			return flag;
		}

		#endregion
	}
}
