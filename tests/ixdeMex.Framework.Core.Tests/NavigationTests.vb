Imports System.Reactive.Disposables
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Navigation
Imports Xunit

Public Class NavigationTests

    ''' <summary>
    ''' One shared context instance, which the tests compare by identity.
    ''' </summary>
    Private Shared ReadOnly Dialog As New NavigationContext("Dialog")

    ''' <summary>
    ''' A page with a parameterless OnNavigate and one overload per parameter type, so Received
    ''' shows which one the router chose.
    ''' </summary>
    Private Class SettingsPage
        Inherits NavigatePageViewModel
        Implements INavigateTo(Of String), INavigateTo(Of Integer)

        Public Received As String
        Public FailWith As Exception

        Public Overrides Function OnNavigate() As Task
            Received = "none"
            Return Task.CompletedTask
        End Function

        Private Function OnNavigateName(name As String) As Task Implements INavigateTo(Of String).OnNavigate
            ' With FailWith set, the String overload returns a faulted task instead of recording
            ' the name.
            If FailWith IsNot Nothing Then Return Task.FromException(FailWith)
            Received = "name " & name
            Return Task.CompletedTask
        End Function

        Private Function OnNavigateId(id As Integer) As Task Implements INavigateTo(Of Integer).OnNavigate
            Received = "id " & id
            Return Task.CompletedTask
        End Function

        ''' <summary>
        ''' Adds a resource to IsActiveDisposables, which the deactivation test expects to be
        ''' released when IsActive turns False.
        ''' </summary>
        Public Sub HoldWhileActive(resource As IDisposable)
            IsActiveDisposables.Add(resource)
        End Sub
    End Class

    ''' <summary>
    ''' A minimal item with a fixed ID and Name, enough for the delete page to list and delete it.
    ''' </summary>
    Private Class Server
        Implements INameID

        Public Sub New(id As Long, name As String)
            Me.ID = id
            Me.Name = name
        End Sub

        Public ReadOnly Property ID As Long Implements INameID.ID
        Public ReadOnly Property Name As String Implements IName.Name
    End Class

    Private Class ListViewModel
        Inherits NavigationViewModel

        ''' <summary>
        ''' Raises a navigation request for a page type in the Dialog context, with one parameter.
        ''' </summary>
        Public Sub Open(Of TPage, TParam)(parameter As TParam)
            Me.Navigate(Of TPage, TParam)(Dialog, parameter)
        End Sub

        ''' <summary>
        ''' Asks for a delete page in the Dialog context, and the callback records the ID of each
        ''' server it is given.
        ''' </summary>
        Public Sub Delete(servers As IEnumerable(Of Server), deleted As List(Of Long))
            Me.NavigateDelete(Dialog, servers, Function(x)
                                                   deleted.Add(x.ID)
                                                   Return Task.CompletedTask
                                               End Function, "Server")
        End Sub

        ''' <summary>
        ''' Raises a confirmation request whose task completes with the user's answer.
        ''' </summary>
        Public Function Confirm(title As String, message As String) As Task(Of Boolean)
            Return Navigation.NavigateConfirmAsync(Dialog, title, message)
        End Function
    End Class

    ''' <summary>
    ''' What the launcher window does with a dialog request: make the page, route the request to
    ''' it and close it (OnNavigatedFrom) when it asks to close.
    ''' </summary>
    Private Class DialogHost
        ''' <summary>
        ''' The plain router is wrapped in the loadable one, which tracks IsLoaded and IsLoading
        ''' around each route.
        ''' </summary>
        Public ReadOnly Router As INavigationRouter = New LoadableNavigationRouter(New NavigationRouter())
        Public Page As IPage

        Public Sub New(source As INavigate)
            source.WhenNavigateRequested.Subscribe(Async Sub(request)
                                                        ' The page is made from the requested type with its
                                                        ' parameterless constructor.
                                                        Page = DirectCast(Activator.CreateInstance(request.Target), IPage)
                                                        ' When the page asks to close, the emitted page
                                                        ' receives OnNavigatedFrom.
                                                        Page.WhenCloseRequested.Subscribe(Sub(x) x.OnNavigatedFrom())
                                                        ' The instance is attached to the request before
                                                        ' routing, so the router works on this page.
                                                        request.TargetInstance = Page
                                                        Await Router.RouteAsync(request)
                                                    End Sub)
        End Sub
    End Class

    <Fact>
    Public Async Function RouteAsync_CallsTheOnNavigateThatTakesTheParameter() As Task
        Dim router As New NavigationRouter()
        Dim page As New SettingsPage()

        ' A String parameter reaches the String overload, an Integer reaches the Integer overload,
        ' and an empty array reaches the parameterless OnNavigate.
        Await router.RouteAsync(page, {"alpha"})
        Assert.Equal("name alpha", page.Received)

        Await router.RouteAsync(page, {7})
        Assert.Equal("id 7", page.Received)

        Await router.RouteAsync(page, New Object() {})
        Assert.Equal("none", page.Received)
    End Function

    <Fact>
    Public Async Function RouteAsync_WithAParameterNoPageTakesThrows() As Task
        ' No overload takes a Double, so routing 2.5 throws NavigationException.
        Await Assert.ThrowsAsync(Of NavigationException)(Function() New NavigationRouter().RouteAsync(New SettingsPage(), {2.5}))
    End Function

    <Fact>
    Public Async Function Navigate_RequestReachesThePageThroughTheLoadableRouter() As Task
        Dim list As New ListViewModel()
        Dim host As New DialogHost(list)
        Dim requests As New List(Of NavigationRequest)
        list.WhenNavigateRequested.Subscribe(Sub(x) requests.Add(x))

        list.Open(Of SettingsPage, String)("server 1")
        ' Yielding gives the host's asynchronous handler time to finish routing before the
        ' assertions run.
        Await Task.Yield()

        Dim request = Assert.Single(requests)
        Assert.Same(Dialog, request.Context)
        Assert.Equal(GetType(SettingsPage), request.Target)
        Dim page = DirectCast(host.Page, SettingsPage)
        Assert.Equal("name server 1", page.Received)
        ' After a successful route the page is loaded and no longer loading.
        Assert.True(page.IsLoaded)
        Assert.False(page.IsLoading)
    End Function

    <Fact>
    Public Async Function LoadableRouter_AFailedNavigationLeavesThePageNotLoaded() As Task
        Dim page As New SettingsPage() With {.FailWith = New InvalidOperationException("no server")}
        Dim router As New LoadableNavigationRouter(New NavigationRouter())

        ' The page's own failure comes out of RouteAsync unchanged.
        Await Assert.ThrowsAsync(Of InvalidOperationException)(Function() router.RouteAsync(page, {"x"}))

        ' A failed route leaves neither flag set.
        Assert.False(page.IsLoaded)
        Assert.False(page.IsLoading)
    End Function

    <Fact>
    Public Async Function NavigateConfirmAsync_IsTrueWhenConfirmedAndFalseWhenClosed() As Task
        Dim list As New ListViewModel()
        Dim host As New DialogHost(list)

        Dim confirmed = list.Confirm("Delete", "Delete server?")
        ' The host has already made the confirmation page by the time Confirm returns, so the page
        ' can be read at once.
        Dim page = DirectCast(host.Page, ConfirmationPageViewModel)
        Assert.Equal("Delete server?", page.Message)
        Await page.ConfirmCommand.ExecuteAsync(Nothing)
        ' Running the confirm command completes the pending task with True.
        Assert.True(Await confirmed)

        Dim cancelled = list.Confirm("Delete", "Delete server?")
        Await DirectCast(host.Page, ConfirmationPageViewModel).CloseCommand.ExecuteAsync(Nothing)
        ' Closing the page instead completes the task with False.
        Assert.False(Await cancelled)
    End Function

    <Fact>
    Public Async Function NavigateDelete_DeletesEachItemAndClosesThePage() As Task
        Dim list As New ListViewModel()
        Dim host As New DialogHost(list)
        Dim deleted As New List(Of Long)

        list.Delete({New Server(4, "north"), New Server(9, "south")}, deleted)
        Dim page = DirectCast(host.Page, DeletePageViewModel)
        ' The page lists the servers by name, and two items mean HasSingleItem is False.
        Assert.Equal({"north", "south"}, page.Items)
        Assert.False(page.HasSingleItem)

        Await page.DeleteCommand.ExecuteAsync(Nothing)

        ' The callback runs once per server in the given order, and the page is then closed,
        ' leaving it neither active nor loaded.
        Assert.Equal(New Long() {4, 9}, deleted)
        Assert.False(page.IsActive)
        Assert.False(page.IsLoaded)
    End Function

    <Fact>
    Public Sub PropagateNotifications_StillReachesTheParentAfterThePageIsNavigatedFromAndBack()
        Dim parent As New SettingsPage()
        ' The child sends its notifications on to the parent.
        Dim child As New SettingsPage() With {.Parent = parent, .PropagateNotificationsToParent = True}

        ' Navigating away and then setting a notification must not break the link to the parent.
        child.OnNavigatedFrom()
        child.Notification = New Data.NotificationMessage("server lost")

        Assert.Equal("server lost", parent.Notification?.Message)
    End Sub

    <Fact>
    Public Sub IsActiveDisposables_AreReleasedOnDeactivationAfterThePageIsNavigatedFromAndBack()
        ' The page goes active, is navigated from, and becomes active again before the resource is
        ' added.
        Dim page As New SettingsPage() With {.IsActive = True}
        page.OnNavigatedFrom()
        page.IsActive = True
        Dim released = False
        page.HoldWhileActive(Disposable.Create(Sub() released = True))

        ' Deactivation releases what was added during the second active period.
        page.IsActive = False

        Assert.True(released)
    End Sub

    <Fact>
    Public Sub HistoryPage_ClearDropsTheDisposedPagesFromItems()
        Dim host As New HistoryPageViewModel(Dialog)
        Dim first As New SettingsPage()
        ' Two pages are viewed in the history host.
        host.View(first)
        host.View(New SettingsPage())

        ' Clear disposes the pages and removes them from Items.
        host.Clear()

        Assert.True(first.IsDisposed)
        Assert.Empty(host.Items)
    End Sub

End Class
