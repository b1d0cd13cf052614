' Runs an asynchronous handler that takes a cancellation token and a parameter, enabled by an
' observable flag, and reports each run through several observables. The constructor feeds the
' enable source into IsEnabled, which ICommand.CanExecute reads and whose changes raise
' CanExecuteChanged. ExecuteAsync is the single run path: Execute, ICommand.Execute and the
' untyped interface entries all lead into it. It keeps a running count and one token source per
' run, so IsExecuting, WhenExecuting and Cancel work across overlapping runs. The non-generic
' ReactiveCommand adapts token-only handlers and plain actions to the Unit/Unit form.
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
        ''' Wraps a token-only handler to fit the base signature; the parameter is ignored and every
        ''' successful run yields Unit.Default.
        ''' </summary>
        Friend Sub New(execute As Func(Of CancellationToken, Task), canExecute As IObservable(Of Boolean))
            MyBase.New(Async Function(ct, param)
                           Await execute(ct)
                           Return Unit.Default
                       End Function, canExecute)
        End Sub

#Region "Factory"
        Public Shared Function Create(action As Action, Optional canExecute As IObservable(Of Boolean) = Nothing) As IReactiveCommand
            ' The action runs synchronously inside the wrapper and never sees the token, so Cancel
            ' cannot stop it; an exception it throws still faults the run and reaches Errors.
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
        Inherits NotificationObject
        Implements ICommand
        Implements IObservable(Of CommandResult(Of TResult))
        Implements IObservableCommand(Of TResult)
        Implements IReactiveCommand(Of TParam, TResult)

        Private ReadOnly _CommandHandler As Func(Of CancellationToken, TParam, Task(Of TResult))
        Private ReadOnly _CanExecuteObservable As IObservable(Of Boolean)
        Private _CanExecute As Boolean
        Private ReadOnly _ResultSubject As New Subject(Of CommandResult(Of TResult))
        ''' <summary>
        ''' Number of runs in flight, changed only through Interlocked so each 0-to-1 and 1-to-0
        ''' transition is detected once.
        ''' </summary>
        Private _AsyncCommandNumber As Integer
        Private ReadOnly _WhenExecuting As New Subject(Of Boolean)
        ''' <summary>
        ''' Holds one CancellationTokenSource per running call, added and removed by ExecuteAsync,
        ''' so Cancel reaches every overlapping run.
        ''' </summary>
        Private Property ActiveCommands As ObservableCollection(Of CancellationTokenSource)
#Region "Constructors + Factories"
        Friend Sub New(execute As Func(Of CancellationToken, TParam, Task(Of TResult)), canExecute As IObservable(Of Boolean))
            If execute Is Nothing Then Throw New ArgumentNullException(NameOf(execute))

            _CommandHandler = execute
            _CanExecuteObservable = canExecute

            ActiveCommands = New ObservableCollection(Of CancellationTokenSource)
            ' Without a canExecute source the command is always enabled.
            _CanExecuteSubscription = If(canExecute, Observable.Return(True)).Subscribe(Sub(x) IsEnabled = x)
        End Sub
#End Region
#Region "ObservableCommand Implementation"
        Public ReadOnly Property WhenExecuting As IObservable(Of Boolean) Implements IReactiveCommand(Of TParam, TResult).WhenExecuting
            Get
                Return _WhenExecuting
            End Get
        End Property

        Private ReadOnly _Status As New Subject(Of CommandStatus)
        Private ReadOnly _Errors As New Subject(Of Exception)
        Private ReadOnly _CanExecuteSubscription As IDisposable

        Public ReadOnly Property Scheduler As Global.System.Reactive.Concurrency.IScheduler Implements IObservableCommand.Scheduler
            Get
                ' The reported scheduler is fixed; results and status values are emitted on
                ' whichever thread finishes the handler.
                Return Global.System.Reactive.Concurrency.CurrentThreadScheduler.Instance
            End Get
        End Property

        Public ReadOnly Property Errors As IObservable(Of Exception) Implements IObservableCommand.Errors
            Get
                Return _Errors.AsObservable()
            End Get
        End Property

        ''' <summary>
        ''' The last value of the canExecute source; a change raises CanExecuteChanged.
        ''' </summary>
        Public Property IsEnabled As Boolean Implements IObservableCommand.IsEnabled
            Get
                Return _CanExecute
            End Get
            Private Set(value As Boolean)
                If SetValue(_CanExecute, value) Then RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>
        ''' True while at least one run is active; runs may overlap.
        ''' </summary>
        Public ReadOnly Property IsExecuting As Boolean Implements IObservableCommand.IsExecuting
            Get
                Return _AsyncCommandNumber > 0
            End Get
        End Property

        ''' <summary>
        ''' Runs the handler when the command is enabled (else returns the default of TResult). Each
        ''' run is published as a CommandResult and as CommandStatus values; a failed or cancelled
        ''' run also faults the returned task.
        ''' </summary>
        Public Async Function ExecuteAsync(parameter As TParam) As Task(Of TResult)
            ' A disabled command skips the handler: no status, result or executing change is
            ' published, and the caller gets Nothing, the default of TResult.
            If Not IsEnabled Then Return Nothing

            Dim cts As New CancellationTokenSource
            ActiveCommands.Add(cts)
            ' Only the first of overlapping runs raises the executing signal. Example: two runs
            ' started together move the count 0→1→2 and Executing is sent once; as both finish it
            ' goes 2→1→0 and Idle is sent once, so status shows Executing, Completed, Completed,
            ' Idle.
            If Interlocked.Increment(_AsyncCommandNumber) = 1 Then OnIsExecutingChanged(True)
            Try
                Dim result = Await _CommandHandler(cts.Token, parameter)
                _ResultSubject.OnNext(New CommandResult(Of TResult)(CommandResultState.Completed, result))
                _Status.OnNext(CommandStatus.Completed)
                Return result
            Catch ex As OperationCanceledException
                _ResultSubject.OnNext(New CommandResult(Of TResult)(CommandResultState.Cancelled, [error]:=ex))
                _Status.OnNext(CommandStatus.Canceled)
                Throw
            Catch ex As Exception
                _ResultSubject.OnNext(New CommandResult(Of TResult)(CommandResultState.Error, [error]:=ex))
                _Errors.OnNext(ex)
                _Status.OnNext(CommandStatus.Faulted)
                Throw
            Finally
                ' Cleanup runs on every outcome; removing the source before disposing it keeps
                ' later Cancel calls from reaching it.
                ActiveCommands.Remove(cts)
                cts.Dispose()
                If Interlocked.Decrement(_AsyncCommandNumber) = 0 Then OnIsExecutingChanged(False)
            End Try
        End Function

        Public Function Execute(parameter As TParam) As IObservable(Of TResult)
            ' ExecuteAsync is called immediately, not on subscription, so the run starts even if
            ' nobody subscribes to the returned observable.
            Return Global.System.Reactive.Threading.Tasks.TaskObservableExtensions.ToObservable(ExecuteAsync(parameter))
        End Function

        Private Sub OnIsExecutingChanged(isExecuting As Boolean)
            ' Executing is sent before IsExecuting and WhenExecuting change and Idle after them,
            ' so status observers see Executing ahead of, and Idle behind, the Completed, Canceled
            ' or Faulted values of the runs.
            If isExecuting Then _Status.OnNext(CommandStatus.Executing)
            Me.RaisePropertyChanged(NameOf(Me.IsExecuting))
            _WhenExecuting.OnNext(isExecuting)
            If Not isExecuting Then _Status.OnNext(CommandStatus.Idle)
        End Sub

        ''' <summary>
        ''' The untyped paths take the parameter as TParam and report a failure only through
        ''' Errors and the results, as ObservableCommand does.
        ''' </summary>
        Private Async Function IObservableCommand_ExecuteAsync(parameter As Object) As Task Implements IObservableCommand.ExecuteAsync
            Try
                ' Any failure here is swallowed, so ICommand.Execute, which does not await this
                ' task, leaves no faulted task; handler failures have already gone out as results,
                ' and non-cancellation ones through Errors.
                Await ExecuteAsync(CType(parameter, TParam))
            Catch
            End Try
        End Function

        Private Function IObservableCommandOfT_ExecuteAsync(parameter As TResult) As Task Implements IObservableCommand(Of TResult).ExecuteAsync
            ' The typed argument is passed on as Object and converted to TParam by the untyped
            ' path.
            Return IObservableCommand_ExecuteAsync(parameter)
        End Function

        Public Sub Cancel() Implements IObservableCommand.Cancel
            ' Iterates a snapshot because a run that ends during Cancel removes its source from
            ' ActiveCommands.
            For Each cts In ActiveCommands.ToList()
                cts.Cancel()
            Next
        End Sub

        Public Function Subscribe(observer As IObserver(Of CommandResult(Of TResult))) As IDisposable Implements IObservable(Of CommandResult(Of TResult)).Subscribe
            Return _ResultSubject.Subscribe(observer)
        End Function

        Public Function Subscribe(observer As IObserver(Of CommandStatus)) As IDisposable Implements IObservable(Of CommandStatus).Subscribe
            Return _Status.Subscribe(observer)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The enable source is dropped first so it cannot re-enable the command after
            ' IsEnabled is forced to False below; running handlers are then cancelled and all
            ' subjects completed.
            _CanExecuteSubscription.Dispose()
            Cancel()
            IsEnabled = False
            _ResultSubject.OnCompleted()
            _Status.OnCompleted()
            _Errors.OnCompleted()
            _WhenExecuting.OnCompleted()
        End Sub
#End Region
#Region "ICommand Implementation"
        Public Custom Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
            AddHandler(ByVal value As System.EventHandler)
                ' Handlers are registered with WeakEventManager keyed on this command; IsEnabled's
                ' setter reaches them through RaiseEvent.
                WeakEventManager(Of ICommand, EventHandler, EventArgs).AddHandler(Me, value)
            End AddHandler
            RemoveHandler(ByVal value As System.EventHandler)
                WeakEventManager(Of ICommand, EventHandler, EventArgs).RemoveHandler(Me, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As System.EventArgs)
                WeakEventManager(Of System.Windows.Input.ICommand, EventHandler, EventArgs).DeliverEvent(Me, e)
            End RaiseEvent
        End Event

        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            ' The parameter is ignored; enablement depends only on the canExecute source.
            Return IsEnabled
        End Function

        Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            ' The task is not awaited, which relies on the untyped path never faulting.
            IObservableCommand_ExecuteAsync(parameter)
        End Sub

        Private Function ICommandOfT_CanExecute(parameter As TResult) As Boolean Implements ICommand(Of TResult).CanExecute
            Return IsEnabled
        End Function

        Private Sub ICommandOfT_Execute(parameter As TResult) Implements ICommand(Of TResult).Execute
            IObservableCommand_ExecuteAsync(parameter)
        End Sub
#End Region
    End Class
End Namespace
