' Implements a WPF-style ICommand whose enabled state follows an IObservable(Of Boolean), and
' whose action is an asynchronous delegate that receives a cancellation token. The Create
' factories adapt plain actions and task-returning functions to one delegate shape, (parameter,
' token) to Task, and pass it to the protected constructor. ExecuteAsync runs that delegate and
' publishes each run's progress to subscribers as CommandStatus values. Failures are pushed to the
' Errors stream, and Cancel signals the token of the current run. Dispose ends the status stream,
' stops following the enabled source and leaves the command disabled.
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Threading
Imports System.Windows.Input

Namespace MVVM
   Public Class ObservableCommand
      Inherits NotificationObject
      Implements IObservableCommand

      ''' <summary>
      ''' Created lazily in non-thread-safe mode, so a fault is only forwarded if Errors was read
      ''' before that fault happened.
      ''' </summary>
      Private _Errors As Lazy(Of Subject(Of System.Exception))
      Private _Scheduler As IScheduler
      Private ReadOnly Property Scheduler As IScheduler Implements IObservableCommand.Scheduler
         Get
            Return _Scheduler
         End Get
      End Property

      ''' <summary>
      ''' Handlers are held through WeakEventManager, so the command does not keep listeners alive
      ''' by its own reference.
      ''' </summary>
      Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
         AddHandler(value As EventHandler)
            WeakEventManager(Of ICommand, EventHandler, EventArgs).[AddHandler](Me, value)
         End AddHandler
         RemoveHandler(value As EventHandler)
            WeakEventManager(Of ICommand, EventHandler, EventArgs).[RemoveHandler](Me, value)
         End RemoveHandler
         RaiseEvent(sender As Object, e As EventArgs)
            WeakEventManager(Of ICommand, EventHandler, EventArgs).DeliverEvent(Me, e)
         End RaiseEvent
      End Event
      ''' <summary>
      ''' Every factory wraps its delegate into this shape, and the generic subclass casts the
      ''' parameter before calling through it.
      ''' </summary>
      Private ReadOnly _Execute As Func(Of Object, CancellationToken, Task)
      Private ReadOnly _CanExecuteSubscription As IDisposable
      ''' <summary>
      ''' Emits Executing, then one of Canceled, Faulted or Completed, then Idle for each run that
      ''' starts.
      ''' </summary>
      Private ReadOnly _Trigger As Subject(Of CommandStatus)

      ''' <summary>
      ''' Holds the token source of the latest started run so that Cancel can reach it; it is
      ''' cleared when that run ends.
      ''' </summary>
      Private _CancellationTokenSource As CancellationTokenSource


      ''' <summary>
      ''' Built from a source of False, so it reports disabled once that value arrives and
      ''' ExecuteAsync never runs its no-op action.
      ''' </summary>
      Public Shared Property Disabled As IObservableCommand = ObservableCommand.Create(Observable.Return(False))

      Public Shared Function Create(Of TParameter)(ByVal execute As Action(Of TParameter),
         Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
         Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)

         ' A missing source becomes a constant True, so the command is enabled as soon as that
         ' value is observed.
         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         Return New ObservableCommand(Of TParameter)(
            Async Function(param As TParameter, ct As CancellationToken)
               ' Runs synchronously and ignores the token, so cancelling cannot stop it once it
               ' has started.
               execute(param)
               Await Task.CompletedTask
            End Function, canExecuteSource, scheduler)
      End Function

      Public Shared Function Create(Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
         Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand

         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         ' Delegates to the Action overload with an empty body, which yields a command that only
         ' cycles through its statuses.
         Return ObservableCommand.Create(Sub()
                                            Return
                                         End Sub, canExecuteSource, scheduler)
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

      Public Shared Function Create(execute As Func(Of CancellationToken, Task),
         Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
         Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand

         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         Return New ObservableCommand(
            Async Function(param As Object, ct As CancellationToken)
               ' Only this overload hands the token to the caller's code. The run ends as Canceled
               ' only if that code lets a cancellation for the token escape.
               Await execute(ct)
            End Function, canExecuteSource, scheduler)
      End Function

      Public Shared Function Create(Of TParameter)(ByVal execute As Func(Of TParameter, Task),
         Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
         Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)

         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         Return New ObservableCommand(Of TParameter)(
            Async Function(param As TParameter, ct As CancellationToken)
               Await execute(param)
            End Function, canExecuteSource, scheduler)
      End Function


      Public Shared Function Create(execute As Func(Of Task),
         Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
         Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand

         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         Return New ObservableCommand(
            Async Function(param As Object, ct As CancellationToken)
               Await execute()
            End Function, canExecuteSource, scheduler)
      End Function

      Public Shared Function Create(execute As Action, Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
                                    Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand

         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         Return New ObservableCommand(
            Async Function(param As Object, ct As CancellationToken)
               execute()
               Await Task.CompletedTask
            End Function, canExecuteSource, scheduler)
      End Function

      Protected Sub New(execute As Func(Of Object, CancellationToken, Task),
                        Optional canExecuteSource As IObservable(Of Boolean) = Nothing, Optional scheduler As IScheduler = Nothing)

         _Execute = execute
         canExecuteSource = If(canExecuteSource, Observable.Return(True))

         ' Enabled-state updates are delivered on this scheduler, and Dispose also uses it for its
         ' final CanExecuteChanged.
         _Scheduler = If(scheduler, CurrentThreadScheduler.Instance)

         ' Passing False selects the lazy mode without thread-safety.
         _Errors = New Lazy(Of Subject(Of System.Exception))(Function() New Subject(Of System.Exception), False)
         _Trigger = New Subject(Of CommandStatus)

         ' Each value from the source updates IsEnabled and raises CanExecuteChanged on the
         ' scheduler. The subscription lives until Dispose.
         _CanExecuteSubscription = canExecuteSource _
            .ObserveOn(_Scheduler) _
            .Subscribe(Sub(x As Boolean)
                          Me.IsEnabled = x
                          RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
                       End Sub)
      End Sub

      Public ReadOnly Property Errors As IObservable(Of System.Exception) Implements IObservableCommand.Errors
         Get
            ' Reading this creates the subject, which is what switches on error forwarding in
            ' ExecuteAsync.
            Return _Errors.Value.AsObservable
         End Get
      End Property

      Private _IsEnabled As Boolean
      Public Property IsEnabled As Boolean Implements IObservableCommand.IsEnabled
         Get
            Return _IsEnabled
         End Get
         Private Set(value As Boolean)
            Me.SetValue(_IsEnabled, value, Nothing, "IsEnabled", False)
         End Set
      End Property
      Private _IsExecuting As Boolean
      Public Property IsExecuting As Boolean Implements IObservableCommand.IsExecuting
         Get
            Return _IsExecuting
         End Get
         Private Set(value As Boolean)
            Me.SetValue(_IsExecuting, value, Nothing, "IsExecuting", False)
         End Set
      End Property

      ''' <summary>
      ''' The parameter is ignored; the answer is the last value seen from the enabled source.
      ''' </summary>
      Protected Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
         Return Me.IsEnabled
      End Function

      ''' <summary>
      ''' ExecuteAsync catches the delegate's failures and reports them through statuses and Errors
      ''' instead of throwing into this async Sub.
      ''' </summary>
      Protected Async Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
         Await ExecuteAsync(parameter)
      End Sub

      Protected Async Function ExecuteAsync(ByVal parameter As Object) As Task Implements IObservableCommand.ExecuteAsync
         ' A disabled command returns without emitting any status. IsExecuting is not checked, so
         ' a second call can start while a run is still in progress.
         If Not Me.IsEnabled Then Return

         _Trigger.OnNext(CommandStatus.Executing)

         Me.IsExecuting = True

         ' Each run gets its own token source. Cancel reaches only the one stored last.
         Dim cts = New CancellationTokenSource
         _CancellationTokenSource = cts

         ' The delegate is started before the Try, so the Try only observes the returned task;
         ' a synchronous throw from the delegate is turned into a faulted task here.
         Dim task As System.Threading.Tasks.Task
         Try
            task = _Execute.Invoke(parameter, cts.Token)
         Catch ex As Exception
            task = System.Threading.Tasks.Task.FromException(ex)
         End Try

         ' The exception is swallowed here; the outcome is read afterwards from the task's state.
         Try
            Await task
         Catch
         End Try

         ' Clears the field only if it still refers to this run's source, so a newer overlapping
         ' run stays cancellable.
         Interlocked.CompareExchange(_CancellationTokenSource, Nothing, cts)

         cts.Dispose()

         ' After Dispose the subject is gone, so a run that finishes late stops here without
         ' touching IsExecuting or any status.
         If _IsDisposed Then Return

         Me.IsExecuting = False

         ' Cancellation is checked before fault, so a cancelled run is never reported as Faulted.
         If task.IsCanceled Then
            _Trigger.OnNext(CommandStatus.Canceled)
         ElseIf task.IsFaulted Then
            ' Forwards the first inner exception of the task's AggregateException, and only when
            ' Errors has already been read.
            If _Errors.IsValueCreated Then _Errors.Value.OnNext(task.Exception.InnerException)
            _Trigger.OnNext(CommandStatus.Faulted)
         Else
            _Trigger.OnNext(CommandStatus.Completed)
         End If

         ' Status subscribers run synchronously inside OnNext and may dispose the command; a
         ' disposed Rx subject would throw on Idle.
         If _IsDisposed Then Return

         _Trigger.OnNext(CommandStatus.Idle)
      End Function

      Public Function Subscribe(observer As IObserver(Of CommandStatus)) As IDisposable Implements IObservable(Of CommandStatus).Subscribe
         Return _Trigger.Subscribe(observer)
      End Function

      Public Sub Cancel() Implements IObservableCommand.Cancel
         ' Does nothing when no run is registered.
         _CancellationTokenSource?.Cancel()
      End Sub

      Dim _IsDisposed As Boolean
      Public Sub Dispose() Implements IDisposable.Dispose
         If _IsDisposed Then Return
         _IsDisposed = True

         _Trigger.OnCompleted()
         _Trigger.Dispose()

         _CanExecuteSubscription.Dispose()

         ' Reading Value here creates the subject if it did not exist, so disposing always has an
         ' object to act on.
         _Errors.Value.Dispose()

         ' The flag is set false at once so CanExecute answers False immediately. The scheduled
         ' call repeats it and raises CanExecuteChanged on the command's scheduler, ignoring any
         ' handler exception.
         If Me.IsEnabled Then
            Me.IsEnabled = False
            System.Reactive.Concurrency.Scheduler.Schedule(_Scheduler, Sub()
                                                                          Me.IsEnabled = False

                                                                          Try
                                                                             RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
                                                                          Catch ex As Exception
                                                                          End Try
                                                                       End Sub)
         End If
      End Sub
   End Class

   Partial Public Class ObservableCommand(Of TParameter)
      Inherits ObservableCommand
      Implements IObservableCommand(Of TParameter)

      Public Sub New(execute As Func(Of TParameter, CancellationToken, Task),
                     Optional canExecuteSource As IObservable(Of Boolean) = Nothing, Optional scheduler As IScheduler = Nothing)
         ' The cast happens inside the wrapped delegate, which runs inside ExecuteAsync's Try. An
         ' incompatible parameter therefore ends the run as Faulted with an InvalidCastException
         ' instead of throwing to the caller.
         MyBase.New(Function(param As Object, ct As CancellationToken) execute(CType(param, TParameter), ct),
                    canExecuteSource, scheduler)
      End Sub

      ''' <summary>
      ''' Gives typed callers a strongly typed entry point; the same base logic and checks apply.
      ''' </summary>
      Public Shadows Function ExecuteAsync(ByVal parameter As TParameter) As Task Implements IObservableCommand(Of TParameter).ExecuteAsync
         Return MyBase.ExecuteAsync(parameter)
      End Function

   End Class
End Namespace
