' Defines page view models for a navigation hierarchy. The base page has a cancel/close command,
' busy state kept in a ProgressViewModel and copied up to a parent page, and observables for
' "close requested" and "closed". A save page enables its save command only when the page is idle,
' loaded and allowed to save. A confirmation page reports whether OK was chosen. RequestClose
' (directly or through CloseCommand) only signals WhenCloseRequested. OnNavigatedFrom does the
' actual teardown: it cancels work, resets state, runs OnClose, emits WhenClosed and disposes
' OnCloseDisposables.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Reactive.Threading.Tasks
Imports System.Threading
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData
Imports DynamicData.Binding
Imports System.Windows.Input

Namespace MVVM

    ''' <summary>
    ''' Pages have the following possibilities/restrictions:
    ''' - Can't be listed for multiple parents
    ''' - Can have child pages
    ''' - Can raise notification messages
    ''' - Can have commands
    ''' - Can be closed (send signal to parent)
    ''' - Can be busy
    ''' </summary>
    Partial Public MustInherit Class PageViewModel
        Inherits NavigationViewModel
        Implements IPage
        Implements ITitle
        Implements IBusy
#Region "Commands"
        ''' <summary>
        ''' This initializer runs during base construction, before any derived class's fields are
        ''' set. An override of WhenCanClose must therefore not depend on derived fields.
        ''' DisposeWith ties the command's lifetime to the page.
        ''' </summary>
        Private ReadOnly _CloseCommand As IObservableCommand = (Me.CreateCommand(AddressOf Close, Me.WhenCanClose)).DisposeWith(Me)
        Public ReadOnly Property CloseCommand() As IObservableCommand
            Get
                Return _CloseCommand
            End Get
        End Property

        ''' <summary>
        ''' Field initializers run in declaration order, so this must stay below _CloseCommand or it
        ''' would wrap Nothing.
        ''' </summary>
        Private ReadOnly _CloseCommandDescription As CommandViewModel = (New CommandViewModel(_CloseCommand, My.Resources.Labels.Cancel))
        Public ReadOnly Property CloseCommandDescription As CommandViewModel
            Get
                Return _CloseCommandDescription
            End Get
        End Property

        ''' <summary>
        ''' OnNavigatedFrom cancels this source and then replaces it, so CancelToken is live again
        ''' when the page is shown again.
        ''' </summary>
        Private _cancelTokenSource As New CancellationTokenSource
        ''' <summary>
        ''' A token read before OnNavigatedFrom stays cancelled for good. Async work should read
        ''' this at its start so that each visit to the page gets the token of its own source.
        ''' </summary>
        Protected ReadOnly Property CancelToken As CancellationToken
            Get
                Return _cancelTokenSource.Token
            End Get
        End Property

        ''' <summary>
        ''' Derived pages can override this to add conditions for closing. By default closing is
        ''' allowed whenever the page is not busy.
        ''' </summary>
        Protected Overridable ReadOnly Property WhenCanClose As IObservable(Of Boolean)
            Get
                Return Me.WhenNotBusy
            End Get
        End Property
        Public ReadOnly Property WhenNotBusy As IObservable(Of Boolean)
            Get
                ' Each read builds a new pipeline that emits the inverted IsBusy value on every
                ' change. Without a scheduler, values arrive on whatever thread changed IsBusy.
                Dim result = Me.Progress.WhenValueChanged(Function(x) x.IsBusy).Select(Function(x) Not x)
                If _Scheduler IsNot Nothing Then
                    result = result.ObserveOn(_Scheduler)
                End If
                Return result
            End Get
        End Property
#End Region

#Region "Navigation"
        ''' <summary>
        ''' Occurs when [close requested].
        ''' </summary>
        Private ReadOnly _CloseRequestedSubject As New Lazy(Of Subject(Of IPage))(Function() New Subject(Of IPage))
        ''' <summary>
        ''' The subject is created lazily, and RequestClose emits only if it already exists. Close
        ''' requests made before anyone reads this property are dropped. AsObservable stops callers
        ''' from pushing values into the subject.
        ''' </summary>
        Public ReadOnly Property WhenCloseRequested() As IObservable(Of IPage) Implements IPage.WhenCloseRequested
            Get
                Return _CloseRequestedSubject.Value.AsObservable
            End Get
        End Property

        ''' <summary>
        ''' Occurs when the page is closed by the parent
        ''' </summary>
        Private ReadOnly _ClosedSubject As New Lazy(Of Subject(Of IPage))(Function() New Subject(Of IPage))
        ''' <summary>
        ''' Works like WhenCloseRequested: OnNavigatedFrom emits here only if this property, or
        ''' GetResultAsync, has already created the subject.
        ''' </summary>
        Public ReadOnly Property WhenClosed As IObservable(Of IPage) Implements IPage.WhenClosed
            Get
                Return _ClosedSubject.Value.AsObservable
            End Get
        End Property

        ''' <summary>
        ''' Created on demand. OnNavigatedFrom disposes and clears it, so items added here live for
        ''' one visit only, and the next access after a close starts a fresh collection.
        ''' </summary>
        Protected ReadOnly Property OnCloseDisposables() As CompositeDisposable Implements IPage.OnCloseDisposables
            Get
                If _OnCloseDisposables Is Nothing Then
                    _OnCloseDisposables = New CompositeDisposable
                End If
                Return _OnCloseDisposables
            End Get
        End Property

        ''' <summary>
        ''' Created on first access, like OnCloseDisposables.
        ''' </summary>
        Protected ReadOnly Property IsActiveDisposables() As CompositeDisposable
            Get
                If _IsActiveDisposables Is Nothing Then
                    _IsActiveDisposables = New CompositeDisposable
                End If
                Return _IsActiveDisposables
            End Get
        End Property

        Private ReadOnly _Commands As New ObservableCollectionExtended(Of CommandViewModel)
        Public ReadOnly Property Commands As ObservableCollectionExtended(Of CommandViewModel) Implements IPage.Commands
            Get
                Return _Commands
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the parent.
        ''' </summary>
        ''' <value>
        ''' The parent.
        ''' </value>
        Public Property Parent() As IPage
            Get
                Return _Parent
            End Get
            Set(ByVal value As IPage)
                Me.SetValue(_Parent, value)
            End Set
        End Property

        Public Property PropagateNotificationsToParent As Boolean Implements IPage.PropagateNotificationsToParent
            Get
                Return _PropagateNotificationsToParent
            End Get
            Set(value As Boolean)
                Me.SetValue(_PropagateNotificationsToParent, value)
            End Set
        End Property
#End Region

#Region "UI Related"
        Public Property Title() As String Implements ITitle.Title
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                Me.SetValue(_Title, value)
            End Set
        End Property

        Public Property IsLoading() As Boolean
            Get
                Return _IsLoading
            End Get
            Set(ByVal value As Boolean)
                Me.SetValue(_IsLoading, value)
            End Set
        End Property

        Public Property IsLoaded() As Boolean
            Get
                Return _IsLoaded
            End Get
            Set(ByVal value As Boolean)
                Me.SetValue(_IsLoaded, value)
            End Set
        End Property

        Public ReadOnly Property Progress As ProgressViewModel
            Get
                ' The subscription looks up Parent on every change, so reassigning Parent
                ' redirects syncing. Each change copies this page's progress into the parent
                ' page's Progress. That copy raises the parent's own changes, so busy state climbs
                ' the whole chain of PageViewModel parents.
                If _Progress Is Nothing Then
                    _Progress = New ProgressViewModel
                    _Progress.WhenAnyPropertyChanged.Subscribe(Sub(x)
                                                                   Dim parentPage = TryCast(Me.Parent, PageViewModel)
                                                                   If parentPage IsNot Nothing Then
                                                                       Me.Progress.SyncProperties(parentPage.Progress)
                                                                   End If
                                                               End Sub)
                End If
                Return _Progress
            End Get
        End Property
        Public Property IsBusy As Boolean Implements IBusy.IsBusy
            Get
                Return Me.Progress.IsBusy
            End Get
            Set(value As Boolean)
                ' The value lives in Progress rather than a field here, so the change for IsBusy
                ' is raised explicitly.
                Me.Progress.IsBusy = value
                Me.RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Marks the page as active.
        ''' </summary>
        Public Property IsActive As Boolean Implements IPage.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsActive, value)
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Closes the page
        ''' </summary>
        Public Sub OnNavigatedFrom() Implements IPage.OnNavigatedFrom
            ' Cancellation comes first so running work stops before the state is reset. OnClose
            ' runs before WhenClosed emits and before the disposables go, so overrides can still
            ' use their subscriptions. A new source is created last so CancelToken is live again
            ' on the next visit.
            If Not _cancelTokenSource.IsCancellationRequested Then _cancelTokenSource.Cancel()
            Me.Notification = Nothing
            Me.IsActive = False
            Me.IsLoading = False
            Me.IsLoaded = False
            Me.OnClose()
            If _ClosedSubject.IsValueCreated Then _ClosedSubject.Value.OnNext(Me)
            _OnCloseDisposables?.Dispose()
            _OnCloseDisposables = Nothing
            _cancelTokenSource = New CancellationTokenSource
        End Sub
        Protected Overridable Sub OnClose()

        End Sub
        Protected Overridable Sub Close()
            Me.RequestClose()
        End Sub

        Public Sub RequestClose() Implements IPage.RequestClose
            ' This only clears the notification and signals observers; the page stays open until
            ' OnNavigatedFrom is called.
            Me.Notification = Nothing
            If _CloseRequestedSubject.IsValueCreated Then _CloseRequestedSubject.Value.OnNext(Me)
        End Sub

        Protected Function GetCommand(cmd As ICommand) As CommandViewModel
            ' Matches by reference. First throws InvalidOperationException when no
            ' CommandViewModel wraps cmd.
            Return Me.Commands.Where(Function(x) x.Command Is cmd).First
        End Function
#End Region

    End Class

    Public MustInherit Class SavePageViewModel
        Inherits ValidatablePageViewModel

        Private _CanSave As Boolean
        Protected Property CanSave As Boolean
            Get
                Return _CanSave
            End Get
            Set(value As Boolean)
                Me.SetValue(_CanSave, value)
            End Set
        End Property
        Protected Property CloseOnSave As Boolean

        ''' <summary>
        ''' The command is enabled only when the page is not busy, loaded and CanSave is set. For
        ''' example, notBusy=True, isLoaded=True, canSave=False gives False, while being busy or not
        ''' loaded gives False whatever CanSave is. DistinctUntilChanged drops repeats, and Throttle
        ''' waits 500 ms for the value to settle, so quick toggles emit only their last value. If
        ''' execution fails, Progress is reset.
        ''' </summary>
        Private ReadOnly _SaveCommand As IObservableCommand = (Me.WhenNotBusy.CombineLatest(Me.WhenValueChanged(Function(x) x.IsLoaded), Me.WhenValueChanged(Function(x) x.CanSave), Function(notBusy, isLoaded, canSave) If(Not notBusy OrElse Not isLoaded, False, canSave)).DistinctUntilChanged.Throttle(TimeSpan.FromMilliseconds(500)).CreateCommand(AddressOf ExecuteSaveAsync, Sub(ex) Me.Progress.Reset(), True)).DisposeWith(Me)
        Public ReadOnly Property SaveCommand As IObservableCommand
            Get
                Return _SaveCommand
            End Get
        End Property

        Private ReadOnly _SaveCommandDescription As CommandViewModel = (New CommandViewModel(_SaveCommand, My.Resources.Labels.Save))
        Public ReadOnly Property SaveCommandDescription As CommandViewModel
            Get
                Return _SaveCommandDescription
            End Get
        End Property

        ''' <summary>
        ''' If Save throws, the reset and close below are skipped, and the command's error handler
        ''' resets Progress instead.
        ''' </summary>
        Protected Async Function ExecuteSaveAsync() As Task
            Me.Validate()
            Await Me.Save()

            Progress.Reset()
            If Me.CloseOnSave Then Me.RequestClose()
        End Function
        Protected MustOverride Function Save() As Task
    End Class

    Public Class ConfirmationPageViewModel
        Inherits PageViewModel
        Implements INavigateTo(Of ConfirmationContext)
        Implements INavigationResult(Of Boolean)

        Public Sub New()
            MyBase.New(Nothing)
            ' Field initializers run right after MyBase.New, so ConfirmCommand is already set
            ' here. The page shows exactly two commands: cancel closes without confirming, and OK
            ' confirms.
            Me.Commands.ReplaceAll(New CommandViewModel() {New CommandViewModel(Me.CloseCommand, My.Resources.Labels.Cancel, False, True, Nothing), New CommandViewModel(Me.ConfirmCommand, My.Resources.Labels.OK, True, False, Nothing)})
        End Sub

        Private ReadOnly _ConfirmCommand As IObservableCommand = Me.CreateCommand(AddressOf Confirm).DisposeWith(Me)
        Public ReadOnly Property ConfirmCommand As IObservableCommand
            Get
                Return _ConfirmCommand
            End Get
        End Property

        Private _Message As String
        Public Property Message As String
            Get
                Return _Message
            End Get
            Set(value As String)
                Me.SetValue(_Message, value)
            End Set
        End Property

        ''' <summary>
        ''' Only copies the context's texts; nothing is awaited, so navigation continues at once.
        ''' </summary>
        Friend Function View(context As ConfirmationContext) As Task
            Me.Title = context.Title
            Me.Message = context.Message
            Return Task.CompletedTask
        End Function

        Private Function OnNavigate(context As ConfirmationContext) As Task Implements INavigateTo(Of ConfirmationContext).OnNavigate
            Return Me.View(context)
        End Function

        Private _Confirmed As Boolean
        ''' <summary>
        ''' The flag is set before the close request so it is already true when WhenClosed later
        ''' emits.
        ''' </summary>
        Private Sub Confirm()
            _Confirmed = True
            Me.RequestClose()
        End Sub

        Public Function GetResultAsync() As Task(Of Boolean) Implements INavigationResult(Of Boolean).GetResultAsync
            ' Completes with the flag's value on the first WhenClosed emission. Closing through
            ' cancel gives False. Calling this creates the closed subject, so it must be called
            ' before OnNavigatedFrom runs; otherwise that emission is missed and the task never
            ' completes.
            Return (From result In Me.WhenClosed Select _Confirmed).Take(1).ToTask
        End Function
    End Class
End Namespace
