' Helpers for IObservableCommand: streams built from its status values and IsExecuting,
' run-if-allowed calls returning awaitable tasks, and decorator wrappers.
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Threading.Tasks

Imports DynamicData.Binding

Namespace MVVM

	Public Module IObservableCommandExtensions

		<Runtime.CompilerServices.Extension>
		Public Function WhenCompleted(target As IObservableCommand) As IObservable(Of Unit)
			' The command is itself a stream of CommandStatus; only Completed is kept, as Unit.
			Return target.Where(Function(x) x = CommandStatus.Completed).
						Select(Function(x) Unit.Default)
		End Function

		<Runtime.CompilerServices.Extension>
		Public Function WhenExecuting(target As IObservableCommand) As IObservable(Of Boolean)
			Return target.WhenValueChanged(Function(x) x.IsExecuting)
		End Function

		<Runtime.CompilerServices.Extension>
		Public Function TryExecuteAsync(target As IObservableCommand) As Task
			' A disabled command yields an already-finished task, so callers can await it without
			' checking.
			If Not target.CanExecute(Unit.Default) Then
				Return Task.CompletedTask
			End If

			Return target.ExecuteAsync(Unit.Default)
		End Function

		<Runtime.CompilerServices.Extension>
		Public Function TryExecuteOrWaitAsync(target As IObservableCommand) As Task
			If target.CanExecute(Unit.Default) Then
				Return target.ExecuteAsync(Unit.Default)
			End If

			' DynamicData's WhenValueChanged emits the current value first by default, so an idle
			' but disabled command finishes the task at once; a running one finishes when it stops
			' executing.
			Return target.WhenValueChanged(Function(x) x.IsExecuting).
						Where(Function(x) Not x).
						Take(1).
						ToTask()
		End Function

		''' <summary>
		''' The command, disabled while one of its runs is in progress.
		''' </summary>
		<Runtime.CompilerServices.Extension>
		Public Function WithSingleExecution(target As IObservableCommand) As IObservableCommand
			Return New SingleExecutionObservableCommandDecorator(target)
		End Function

		''' <summary>
		''' The command, enabled only while canExecute also returns True.
		''' </summary>
		<Runtime.CompilerServices.Extension>
		Public Function WithCanExecute(target As IObservableCommand, canExecute As Func(Of Boolean)) As IObservableCommand
			Return New CanExecuteObservableCommandDecorator(target, canExecute)
		End Function

	End Module

End Namespace
