Imports System.Reactive.Subjects
Imports System.Reactive.Linq
Imports System.Windows.Input
Imports System.Threading
Imports System.Reactive
Imports System.Collections.ObjectModel

Namespace MVVM

    Public Class ReactiveCommand
        Inherits ReactiveCommand(Of Unit, Unit)
        Implements IReactiveCommand

        ''' <summary>
        ''' The parameter is ignored and every run yields Unit.Default, so callers only await
        ''' completion.
        ''' </summary>
        Friend Sub New(execute As Func(Of CancellationToken, Task), canExecute As IObservable(Of Boolean))
            MyBase.New(Async Function(ct, param)
                           Await execute(ct)
                           Return Unit.Default
                       End Function, canExecute)
        End Sub

#Region "Factory"
        ''' <summary>
        ''' The action runs synchronously inside the task body and ignores the cancellation token;
        ''' canExecute may be left as Nothing.
        ''' </summary>
        Public Shared Function Create(action As Action, Optional canExecute As IObservable(Of Boolean) = Nothing) As IReactiveCommand
            Return New ReactiveCommand(Async Function(ct)
                                           action()
                                           Await Task.CompletedTask
                                       End Function, canExecute)
        End Function
#End Region
#Region "ICommand implementation"
#End Region
    End Class

    Partial Public Class ReactiveCommand(Of TParam, TResult)
        Implements ICommand
        Implements IObservable(Of CommandResult(Of TResult))
        Implements IObservableCommand(Of TResult)
        Implements IReactiveCommand(Of TParam, TResult)

        ''' <summary>
        ''' The handler receives the cancellation token first, then the parameter.
        ''' </summary>
        Private ReadOnly _CommandHandler As Func(Of CancellationToken, TParam, Task(Of TResult))
        Private ReadOnly _CanExecuteObservable As IObservable(Of Boolean)
        Private _CanExecute As Boolean
        Private ReadOnly _ResultSubject As New Subject(Of CommandResult(Of TResult))
        Private _AsyncCommandNumber As Integer
        Private ReadOnly _WhenExecuting As New Subject(Of Boolean)
        Private Property ActiveCommands As ObservableCollection(Of CancellationTokenSource)
#Region "Constructors + Factories"
        Friend Sub New(execute As Func(Of CancellationToken, TParam, Task(Of TResult)), canExecute As IObservable(Of Boolean))
            ' A command without a handler is rejected at construction rather than failing on its
            ' first execution.
            If execute Is Nothing Then Throw New ArgumentNullException(NameOf(execute))

            _CommandHandler = execute
            _CanExecuteObservable = canExecute

            ActiveCommands = New ObservableCollection(Of CancellationTokenSource)
        End Sub
#End Region
#Region "ObservableCommand Implementation"
        Public ReadOnly Property WhenExecuting As IObservable(Of Boolean) Implements IReactiveCommand(Of TParam, TResult).WhenExecuting
            Get
                Return _WhenExecuting
            End Get
        End Property
#End Region
#Region "ICommand Implementation"
        ''' <summary>
        ''' Handlers are kept by WeakEventManager keyed on this instance, not in a field of the
        ''' command; add, remove and raise must use the same manager type so delivery finds them.
        ''' </summary>
        Public Custom Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
            AddHandler(ByVal value As System.EventHandler)
                WeakEventManager(Of ICommand, EventHandler, EventArgs).AddHandler(Me, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler)
                WeakEventManager(Of ICommand, EventHandler, EventArgs).RemoveHandler(Me, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As System.EventArgs)
                WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs).DeliverEvent(Me, e)
            End RaiseEvent
        End Event
#End Region
    End Class
End Namespace
