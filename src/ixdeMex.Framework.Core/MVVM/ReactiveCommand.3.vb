' Defines commands on top of a generic ReactiveCommand(Of TParam, TResult). The non-generic
' ReactiveCommand wraps a cancellable task that has no parameter or result into the Unit, Unit
' shape, and Create wraps a synchronous action the same way. The generic part exposes
' WhenExecuting and routes ICommand.CanExecuteChanged through a WeakEventManager rather than a
' delegate field.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace MVVM

   Public Class ReactiveCommand
      Inherits ReactiveCommand(Of Unit, Unit)
      Implements IReactiveCommand

      Public Sub New(execute As Func(Of CancellationToken, Task), canExecute As IObservable(Of Boolean))
         ' The parameter is ignored, and Unit.Default is returned once execute completes, so
         ' callers learn of completion only.
         MyBase.New(Async Function(ct, param)
                       Await execute(ct)
                       Return Unit.Default
                    End Function, canExecute)
      End Sub

      Public Shared Function Create(action As Action, Optional canExecute As IObservable(Of Boolean) = Nothing) As IReactiveCommand
         ' The action runs synchronously before the already completed task is awaited, and the
         ' cancellation token is ignored.
         Return New ReactiveCommand(Async Function(ct)
                                       action()
                                       Await Task.CompletedTask
                                    End Function, canExecute)
      End Function

   End Class

   Partial Public Class ReactiveCommand(Of TParam, TResult)
      Implements IReactiveCommand(Of TParam, TResult)

      Friend Sub New(execute As Func(Of CancellationToken, TParam, Task(Of TResult)), canExecute As IObservable(Of Boolean))

      End Sub

      Public ReadOnly Property WhenExecuting As IObservable(Of Boolean) Implements IReactiveCommand(Of TParam, TResult).WhenExecuting
         Get
            Return _WhenExecuting
         End Get
      End Property

      ''' <summary>
      ''' Adding, removing and raising all go through the WeakEventManager keyed on this instance,
      ''' so raising delivers to the handlers registered for this command.
      ''' </summary>
      Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
         AddHandler(value As EventHandler)
            WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs).AddHandler(Me, value)
         End AddHandler
         RemoveHandler(value As EventHandler)
            WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs).RemoveHandler(Me, value)
         End RemoveHandler
         RaiseEvent(sender As Object, e As EventArgs)
            WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs).DeliverEvent(Me, e)
         End RaiseEvent
      End Event

   End Class
End Namespace
