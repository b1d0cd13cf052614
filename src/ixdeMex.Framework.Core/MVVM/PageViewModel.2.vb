' Base page view model that holds busy state in a lazily created ProgressViewModel mirrored to a
' parent page. It also tracks loading, loaded and active flags, error notifications, and
' close-request and closed events on lazily created subjects. Pages are swapped through
' NavigateToChild, which fully closes the previous page through OnNavigatedFrom before loading the
' next one. Failures during loading go into the new page's notification instead of reaching the
' caller. Disposables registered for close are released after the closed event fires and are
' rebuilt on next use.
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports System.Windows.Input
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation
Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Extensions
Imports System.Reactive.Disposables
Imports System.Reactive.Subjects
Imports DynamicData.Binding

Namespace MVVM
Partial Public MustInherit Class PageViewModel
    Inherits NavigationViewModel
    Implements IPage, IBusy


#Region "IsBusy"

    ''' <summary>
    ''' Created on first read. Each later property change on it calls SyncProperties with the
    ''' parent's Progress whenever Parent is a PageViewModel.
    ''' </summary>
    Public ReadOnly Property Progress As ProgressViewModel
        Get
            If _Progress Is Nothing Then
                _Progress = New ProgressViewModel()
                _Progress.WhenPropertyChanged().Subscribe(Sub(x)
                                                              ' Parent is read at each change, so a parent
                                                              ' assigned after Progress was created is still
                                                              ' picked up.
                                                              Dim p As PageViewModel = TryCast(Me.Parent, PageViewModel)
                                                              If p IsNot Nothing Then
                                                                  Me.Progress.SyncProperties(p.Progress)
                                                              End If
                                                          End Sub)
            End If

            Return _Progress
        End Get
    End Property

    ''' <summary>
    ''' The value lives in Progress; this property only forwards to it and raises its own change
    ''' notification when set here.
    ''' </summary>
    Public Property IsBusy As Boolean Implements IBusy.IsBusy
        Get
            Return Me.Progress.IsBusy
        End Get
        Set(value As Boolean)
            Me.Progress.IsBusy = value
            Me.RaisePropertyChanged(NameOf(IsBusy))
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property CloseCommand As IObservableCommand

    Public ReadOnly Property Commands As ObservableCollectionExtended(Of CommandViewModel)

#End Region

#Region "Notification"

    Protected Sub DisplayNotificationMessage(message As String, Optional type As NotificationMessageType = NotificationMessageType.Error)
        Me.Notification = New NotificationMessage(message, type)
    End Sub

    Protected Sub ClearNotificationMessage()
        Me.Notification = Nothing
    End Sub

#End Region

#Region "Close"

    ''' <summary>
    ''' The subject is built only when WhenCloseRequested is first read. RequestClose checks
    ''' IsValueCreated, so a request made before anyone read the observable emits nothing and
    ''' creates nothing.
    ''' </summary>
    Private ReadOnly _CloseRequestedSubject As New Lazy(Of Subject(Of PageViewModel))(Function() New Subject(Of PageViewModel)())

    Public ReadOnly Property WhenCloseRequested As IObservable(Of PageViewModel)
        Get
            Return _CloseRequestedSubject.Value.AsObservable()
        End Get
    End Property

    ''' <summary>
    ''' The notification is cleared before the close request is emitted.
    ''' </summary>
    Public Sub RequestClose()
        Me.ClearNotificationMessage()

        If _CloseRequestedSubject.IsValueCreated Then _CloseRequestedSubject.Value.OnNext(Me)
    End Sub

    Private ReadOnly _ClosedSubject As New Lazy(Of Subject(Of PageViewModel))(Function() New Subject(Of PageViewModel)())

    Public ReadOnly Property WhenClosed As IObservable(Of IPage) Implements IPage.WhenClosed
        Get
            Return _ClosedSubject.Value.AsObservable()
        End Get
    End Property

    ''' <summary>
    ''' OnNavigatedFrom disposes and clears this container, so the getter builds a fresh one for
    ''' registrations made after a close.
    ''' </summary>
    Protected ReadOnly Property OnCloseDisposables As CompositeDisposable
        Get
            If _OnCloseDisposables Is Nothing Then
                _OnCloseDisposables = New CompositeDisposable()
            End If
            Return _OnCloseDisposables
        End Get
    End Property

    Protected ReadOnly Property IsActiveDisposables As CompositeDisposable
        Get
            If _IsActiveDisposables Is Nothing Then
                _IsActiveDisposables = New CompositeDisposable()
            End If
            Return _IsActiveDisposables
        End Get
    End Property

    ''' <summary>
    ''' Runs in a fixed order: clear the notification, cancel progress, reset the flags, run the
    ''' OnClose hook, emit closed, and only then dispose OnCloseDisposables. Subscriptions held in
    ''' that container therefore still receive the closed notification.
    ''' </summary>
    Public Sub OnNavigatedFrom() Implements IPage.OnNavigatedFrom
        Me.ClearNotificationMessage()
        Me.Progress.IsCancelled = True
        Me.IsActive = False

        Me.IsLoading = False
        Me.IsLoaded = False

        OnClose()

        If _ClosedSubject.IsValueCreated Then _ClosedSubject.Value.OnNext(Me)

        _OnCloseDisposables?.Dispose()
        _OnCloseDisposables = Nothing

    End Sub

    ''' <summary>
    ''' Override hook that runs after the flags are reset and before WhenClosed emits.
    ''' </summary>
    Protected Overridable Sub OnClose()

    End Sub


#End Region

#Region "Navigation To Child"

    ''' <summary>
    ''' The previous page is closed before the current page loads; a Nothing current just leaves the
    ''' previous page closed. If OnNavigate throws, its message becomes the current page's error
    ''' notification, IsLoaded is set false and IsActive is never set; IsLoading is reset in every
    ''' case.
    ''' </summary>
    Protected Async Function NavigateToChild(Of T As {PageViewModel, INavigateTo})(previous As T, current As T) As Task
        If previous IsNot Nothing Then
            previous.OnNavigatedFrom()
            previous.IsActive = False
            previous.IsLoaded = False
        End If

        If current Is Nothing Then Exit Function

        Try
            current.IsLoading = True
            Await current.OnNavigate()
            current.IsLoaded = True
            current.IsActive = True

        Catch ex As Exception
            current.DisplayNotificationMessage(ex.Message, NotificationMessageType.Error)
            current.IsLoaded = False
        Finally
            current.IsLoading = False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as the overload above, but the INavigateTo(Of TParam) check happens at run
    ''' time. A current page that fails it ends with the InvalidOperationException message in its
    ''' notification instead of an exception to the caller.
    ''' </summary>
    Protected Async Function NavigateToChild(Of TParam)(previous As PageViewModel, current As PageViewModel, param As TParam) As Task
        If previous IsNot Nothing Then
            previous.OnNavigatedFrom()
            previous.IsActive = False
            previous.IsLoaded = False
        End If

        If current Is Nothing Then Exit Function

        Try
            current.IsLoading = True
            If Not TypeOf current Is INavigateTo(Of TParam) Then
                Throw New InvalidOperationException($"current must implement INavigateTo(Of TParam)")
            End If

            Await DirectCast(current, INavigateTo(Of TParam)).OnNavigate(param)
            current.IsLoaded = True
            current.IsActive = True
        Catch ex As Exception
            current.DisplayNotificationMessage(ex.Message, NotificationMessageType.Error)
            current.IsLoaded = False
        Finally
            current.IsLoading = False
        End Try
    End Function

#End Region

#Region "Page State"

    ''' <summary>
    ''' Runs the full close sequence before Dispose, so closed subscribers and OnClose run while the
    ''' page is still intact.
    ''' </summary>
    Public Sub DeactivateCloseAndDispose()
        Me.IsActive = False
        OnNavigatedFrom()
        Me.Dispose()
    End Sub

    Public Property IsLoading As Boolean Implements IPage.IsLoading
        Get
            Return _IsLoading
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsLoading, value, Nothing, NameOf(IsLoading), False)
        End Set
    End Property

    Public Property IsLoaded As Boolean Implements IPage.IsLoaded
        Get
            Return _IsLoaded
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsLoaded, value, Nothing, NameOf(IsLoaded), False)
        End Set
    End Property

    Public Property IsActive As Boolean Implements IPage.IsActive
        Get
            Return _IsActive
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsActive, value, Nothing, NameOf(IsActive), False)
        End Set
    End Property

#End Region

    Public Property Parent As IPage Implements IPage.Parent
        Get
            Return _Parent
        End Get
        Set(value As IPage)
            Me.SetValue(_Parent, value, Nothing, NameOf(Parent), False)
        End Set
    End Property

#Region "To Parent Notifications"

    Public Property PropagateNotificationsToParent As Boolean
        Get
            Return _PropagateNotificationsToParent
        End Get
        Set(value As Boolean)
            Me.SetValue(_PropagateNotificationsToParent, value, Nothing, NameOf(PropagateNotificationsToParent), False)
        End Set
    End Property

#End Region

#Region "View"

    Public Property Icon As Object
        Get
            Return _Icon
        End Get
        Set(value As Object)
            Me.SetValue(_Icon, value, Nothing, NameOf(Icon), False)
        End Set
    End Property

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            Me.SetValue(_Title, value, Nothing, NameOf(Title), False)
        End Set
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' By default the page may close whenever it is not busy; derived pages can override this with
    ''' their own condition.
    ''' </summary>
    Protected Overridable ReadOnly Property WhenCanClose As IObservable(Of Boolean)
        Get
            Return WhenNotBusy
        End Get
    End Property

    Public ReadOnly Property WhenNotBusy As IObservable(Of Boolean)
        Get
            ' WhenValueChanged with True emits the current IsBusy first, so subscribers get an
            ' immediate value, which is then negated. For example, busy False yields True.
            ' ObserveOn is added only when _Scheduler is set.
            Dim obs As IObservable(Of Boolean) = Me.Progress.WhenValueChanged(Function(x) x.IsBusy, True).Select(Function(x) Not x)
            If _Scheduler IsNot Nothing Then
                obs = obs.ObserveOn(_Scheduler)
            End If
            Return obs
        End Get
    End Property


#End Region

#Region "Helper"

    ''' <summary>
    ''' First throws InvalidOperationException when no CommandViewModel wraps this exact command
    ''' instance, because the match is by reference.
    ''' </summary>
    Protected Function GetCommand(cmd As ICommand) As CommandViewModel
        Return (From c As CommandViewModel In Me.Commands
                Where Object.ReferenceEquals(c.Command, cmd)
                Select c).First()
    End Function

#End Region


End Class
End Namespace
