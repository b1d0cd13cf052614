Imports System.Threading
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports ixdeMex.Framework.Core.MVVM
Imports Xunit

Public Class CommandTests

    ''' <summary>
    ''' An empty ViewModel subclass, which is enough to reach CreateCommand and Notification.
    ''' </summary>
    Private Class NotifyingViewModel
        Inherits ViewModel
    End Class

    <Fact>
    Public Sub CanExecute_FollowsTheSourceAndRaisesCanExecuteChanged()
        ' The subject starts at False, so the command begins disabled.
        Dim canExecute As New BehaviorSubject(Of Boolean)(False)
        Dim command = ObservableCommand.Create(Sub()
                                               End Sub, canExecute)
        Dim raised = 0
        ' The handler sits in a local and is kept alive with GC.KeepAlive, so the count cannot
        ' depend on when the delegate could be collected.
        Dim handler As EventHandler = Sub(s, e) raised += 1
        AddHandler command.CanExecuteChanged, handler

        Assert.False(command.CanExecute(Nothing))
        canExecute.OnNext(True)

        Assert.True(command.CanExecute(Nothing))
        Assert.True(command.IsEnabled)
        ' One change of the source raises the event exactly once.
        Assert.Equal(1, raised)
        GC.KeepAlive(handler)
    End Sub

    <Fact>
    Public Async Function ExecuteAsync_ReportsExecutingThenCompletedAndIdle() As Task
        ' The action waits on this gate, which holds the command in its executing state until the
        ' test releases it.
        Dim gate As New TaskCompletionSource(Of Boolean)
        Dim command = ObservableCommand.Create(Function() gate.Task)
        Dim statuses As New List(Of CommandStatus)
        command.Subscribe(Sub(x) statuses.Add(x))

        Dim running = command.ExecuteAsync(Nothing)
        Assert.True(command.IsExecuting)
        gate.SetResult(True)
        Await running

        Assert.False(command.IsExecuting)
        ' For one successful run the statuses arrive in this order.
        Assert.Equal({"Executing", "Completed", "Idle"}, statuses.Select(Function(x) x.ToString()))
    End Function

    <Fact>
    Public Async Function ExecuteAsync_OnADisabledCommandDoesNotRun() As Task
        Dim ran = False
        ' A source that yields False keeps the command disabled, so ExecuteAsync returns without
        ' running the action.
        Dim command = ObservableCommand.Create(Sub() ran = True, Observable.Return(False))

        Await command.ExecuteAsync(Nothing)

        Assert.False(ran)
    End Function

    <Fact>
    Public Async Function CreateCommand_AFailureBecomesTheNotificationAndIsClearedOnTheNextRun() As Task
        Dim vm As New NotifyingViewModel()
        Dim fail = True
        ' The exception is thrown directly from the delegate rather than returned as a faulted
        ' task, and CreateCommand still turns it into the notification.
        Dim command = vm.CreateCommand(Function()
                                           If fail Then Throw New InvalidOperationException("server refused")
                                           Return Task.CompletedTask
                                       End Function)

        Await command.ExecuteAsync(Nothing)
        Assert.Equal("server refused", vm.Notification.Message)

        fail = False
        ' A later successful run clears the earlier notification.
        Await command.ExecuteAsync(Nothing)
        Assert.Null(vm.Notification)
    End Function

    <Fact>
    Public Async Function CreateCommand_TheNotificationDetailsNameTheInnerCause() As Task
        Dim vm As New NotifyingViewModel()
        ' Here the failure is a faulted task whose inner TimeoutException carries the text the
        ' details must show.
        Dim command = vm.CreateCommand(Function() Task.FromException(New InvalidOperationException("save failed", New TimeoutException("link down"))))

        Await command.ExecuteAsync(Nothing)

        Assert.Contains("link down", vm.Notification.Details)
    End Function

    <Fact>
    Public Async Function Cancel_ReachesTheRunStillInProgressAfterAnEarlierRunEnds() As Task
        Dim first As New TaskCompletionSource(Of Boolean)
        Dim runs = 0
        Dim secondToken As CancellationToken
        ' The first run waits on a gate, while the second stores its token and waits until that
        ' token is cancelled.
        Dim command = ObservableCommand.Create(Function(ct As CancellationToken)
                                                   runs += 1
                                                   If runs = 1 Then Return first.Task
                                                   secondToken = ct
                                                   Return Task.Delay(Timeout.Infinite, ct)
                                               End Function)
        Dim firstRun = command.ExecuteAsync(Nothing)
        ' The second run starts while the first is still pending, so the two runs overlap.
        Dim secondRun = command.ExecuteAsync(Nothing)
        first.SetResult(True)
        Await firstRun

        ' Cancel comes after the first run has ended and must still reach the second run.
        command.Cancel()

        Assert.True(secondToken.IsCancellationRequested)
        ' Awaiting the cancelled run does not throw here, and afterwards the command is idle.
        Await secondRun
        Assert.False(command.IsExecuting)
    End Function

    Private Class ServerPages
        Inherits PaginationManagerViewModel(Of Integer)

        Public Loaded As Integer

        ''' <summary>
        ''' Records the current page when loading, so the test can check which page the search asked
        ''' for.
        ''' </summary>
        Protected Overrides Function LoadPageOverrideAsync(subscription As SharedSubscription(Of Integer)) As Task
            Loaded = Pagination.CurrentPage
            Return Task.CompletedTask
        End Function
    End Class

    <Fact>
    Public Async Function SearchCommand_LoadsTheFirstPageOnItsFirstRun() As Task
        Dim pages As New ServerPages()

        Await pages.SearchCommand.ExecuteAsync(Nothing)

        ' The first search loads page 1.
        Assert.Equal(1, pages.Loaded)
        Assert.Null(pages.Notification)
    End Function

End Class
