' Implements an ICommand that is also an observable stream of CommandStatus values, with its
' enabled state driven by an IObservable(Of Boolean). ExecuteAsync runs the wrapped delegate,
' publishing Executing, then Canceled, Faulted or Completed, then Idle on _Trigger, and routing
' faults to Errors. Cancel reaches the running delegate through the token source stored for the
' current run. Dispose completes the stream and disables the command. The shared Create overloads
' adapt plain actions and task functions into the single (parameter, token) delegate form the
' constructors take.
Option Strict On
Option Explicit On

Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Reactive.Threading.Tasks
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Windows.Input

Namespace MVVM

  Partial Public Class ObservableCommand
    Inherits NotificationObject
    Implements IObservableCommand

    ''' <summary>
    ''' Lazy so that the subject exists only once Errors has been read; ExecuteAsync forwards a
    ''' fault only when IsValueCreated is true, otherwise the exception is dropped.
    ''' </summary>
    Private ReadOnly _Errors As Lazy(Of Subject(Of Exception)) = New Lazy(Of Subject(Of Exception))

    ''' <summary>
    ''' Built from a source that yields only False, with a no-op action, so it serves as a shared
    ''' placeholder that is never meant to run.
    ''' </summary>
    Public Shared Property Disabled As IObservableCommand
    Shared Sub New()
      Disabled = Create(Observable.Return(False), Nothing)
    End Sub

    ''' <summary>
    ''' Handlers are registered and raised through WeakEventManager, keyed on this instance, instead
    ''' of a backing delegate field.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
      AddHandler(value As EventHandler)
        WeakEventManager(Of ICommand, EventHandler, EventArgs).AddHandler(Me, value)
      End AddHandler
      RemoveHandler(value As EventHandler)
        WeakEventManager(Of ICommand, EventHandler, EventArgs).RemoveHandler(Me, value)
      End RemoveHandler
      RaiseEvent(sender As Object, e As EventArgs)
        WeakEventManager(Of ICommand, EventHandler, EventArgs).DeliverEvent(Me, e)
      End RaiseEvent
    End Event

    Private ReadOnly Property IObservableCommand_Scheduler As IScheduler Implements IObservableCommand.Scheduler
      Get
        Return _Scheduler
      End Get
    End Property

    Public ReadOnly Property Errors As IObservable(Of Exception) Implements IObservableCommand.Errors
      Get
        Return _Errors.Value.AsObservable()
      End Get
    End Property

    Public Property IsEnabled As Boolean Implements IObservableCommand.IsEnabled
      Get
        Return _IsEnabled
      End Get
      Private Set(value As Boolean)
        Me.SetValue(_IsEnabled, value, Nothing, "IsEnabled", False)
      End Set
    End Property

    Public Property IsExecuting As Boolean Implements IObservableCommand.IsExecuting
      Get
        Return _IsExecuting
      End Get
      Private Set(value As Boolean)
        Me.SetValue(_IsExecuting, value, Nothing, "IsExecuting", False)
      End Set
    End Property

    ''' <summary>
    ''' The parameter is ignored; availability depends only on IsEnabled.
    ''' </summary>
    Protected Function CanExecute(parameter As Object) As Boolean
      Return IsEnabled
    End Function

    Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
      Return CanExecute(parameter)
    End Function

    ''' <summary>
    ''' Async Sub lets ICommand.Execute start the work without awaiting it; ExecuteAsync catches the
    ''' delegate's own exceptions, so they do not escape here.
    ''' </summary>
    Protected Async Sub Execute(parameter As Object)
      Await ExecuteAsync(parameter)
    End Sub

    Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
      Execute(parameter)
    End Sub

    ''' <summary>
    ''' Does nothing when disabled and then completes immediately. For example, a delegate that
    ''' throws InvalidOperationException yields a faulted task whose AggregateException's
    ''' InnerException goes to Errors, followed by Faulted and then Idle.
    ''' </summary>
    Protected Async Function ExecuteAsync(parameter As Object) As Task
      If IsEnabled Then
        _Trigger.OnNext(CommandStatus.Executing)
        IsExecuting = True
        Dim cancellationTokenSource = New CancellationTokenSource
        ' Stored so that Cancel, called from elsewhere while this run is awaited, can signal the
        ' same token.
        _CancellationTokenSource = cancellationTokenSource
        Dim executionTask = _Execute(parameter, cancellationTokenSource.Token)
        ' The outcome is read from the task's state below, so any exception is swallowed here
        ' rather than rethrown to the caller.
        Try : Await executionTask : Catch : End Try
        _CancellationTokenSource = Nothing
        cancellationTokenSource.Dispose()
        ' Dispose may have completed and disposed _Trigger during the await, so no further
        ' statuses are pushed after disposal.
        If Not _IsDisposed Then
          IsExecuting = False
          If executionTask.IsCanceled Then
            _Trigger.OnNext(CommandStatus.Canceled)
          ElseIf executionTask.IsFaulted Then
            If _Errors.IsValueCreated Then
              _Errors.Value.OnNext(executionTask.Exception.InnerException)
            End If
            _Trigger.OnNext(CommandStatus.Faulted)
          Else
            _Trigger.OnNext(CommandStatus.Completed)
          End If
          ' Checked again because an observer reacting to Canceled, Faulted or Completed may have
          ' disposed the command.
          If Not _IsDisposed Then _Trigger.OnNext(CommandStatus.Idle)
        End If
      End If
    End Function

    Private Function IObservableCommand_ExecuteAsync(parameter As Object) As Task Implements IObservableCommand.ExecuteAsync
      Return ExecuteAsync(parameter)
    End Function

    Public Function Subscribe(observer As IObserver(Of CommandStatus)) As IDisposable Implements IObservable(Of CommandStatus).Subscribe
      Return _Trigger.Subscribe(observer)
    End Function

    Public Sub Cancel() Implements IObservableCommand.Cancel
      ' Copied to a local so that ExecuteAsync clearing the field between the check and the call
      ' cannot produce a null reference.
      Dim cancellationTokenSource = _CancellationTokenSource
      If cancellationTokenSource IsNot Nothing Then
        cancellationTokenSource.Cancel()
      End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' The flag makes repeated calls no-ops and tells a still-running ExecuteAsync to stop
      ' publishing.
      If Not _IsDisposed Then
        _IsDisposed = True
        _Trigger.OnCompleted()
        _Trigger.Dispose()
        _CanExecuteSubscription.Dispose()
        _Errors.Value.Dispose()
        If IsEnabled Then
          IsEnabled = False
          ' CanExecuteChanged is raised through the scheduler so bound sources requery and see the
          ' command disabled; exceptions from handlers are discarded.
          _Scheduler.Schedule(
            Sub()
              IsEnabled = False
              Try
                RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
              Catch : End Try
            End Sub)
        End If
      End If
    End Sub

#Region "Factory"
    Public Shared Function Create(Of TParameter)(
      execute As Action(Of TParameter),
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)

      ' Every overload treats a missing source as Observable.Return(True). The synchronous action
      ' runs inline and the token is not passed on, so Cancel cannot stop it.
      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(Of TParameter)(
        Async Function(param, ct)
          execute(param)
          Await Task.CompletedTask
        End Function,
        canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand

      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      ' Resolves to the Action overload with an empty body, giving a command that only reports
      ' statuses.
      Return Create(
      Sub()
      End Sub,
      canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(
      execute As Func(Of CancellationToken, Task),
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand
      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(
      Async Function(param, ct)
        ' The only overload that hands the cancellation token through to caller code.
        Await execute(ct)
      End Function, canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(Of TParameter)(
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)

      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(Of TParameter)(
      Async Function(param, ct)
        Await Task.CompletedTask
      End Function,
      canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(Of TParameter)(
      execute As Func(Of TParameter, Task),
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)

      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(Of TParameter)(
      Async Function(param, ct)
        Await execute(param)
      End Function,
        canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(
      execute As Func(Of Task),
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand
      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(
     Async Function(param, ct)
       Await execute()
     End Function,
      canExecuteSource, scheduler)
    End Function

    Public Shared Function Create(
      execute As Action,
      Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
      Optional scheduler As IScheduler = Nothing) As IObservableCommand
      canExecuteSource = If(canExecuteSource, Observable.Return(True))
      Return New ObservableCommand(
      Async Function(param, ct)
        execute()
        Await Task.CompletedTask
      End Function,
      canExecuteSource, scheduler)
    End Function

#End Region

  End Class

End Namespace
