' Provides base view models for pages that have a parent page, a close lifecycle, busy and
' progress state, and notifications. The generic variant types the parent, and
' NavigatePageViewModel requires an OnNavigate implementation. A page closes when OnNavigatedFrom
' runs: its flags are reset, the OnClose hook and WhenClosed run, and the disposables registered
' for closing are released. NavigateToChild drives that close on the previous child and the load
' cycle on the new one. Notifications can be copied to the parent, navigation requests are always
' forwarded to it, and a second group of disposables is released whenever the page stops being
' active.
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Windows.Input
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.RX.ViewModel
Imports DynamicData
Imports DynamicData.Binding

Namespace MVVM
Public MustInherit Class PageViewModel(Of TParent As {IPage})
	Inherits PageViewModel
	Implements IPage(Of TParent)

	Protected Sub New()
		MyBase.New(Nothing)
	End Sub

	''' <summary>
	''' Reads and writes the untyped base Parent. Reading through this property throws
	''' InvalidCastException if the base Parent was set to a page that is not a TParent.
	''' </summary>
	Public Shadows Property Parent As TParent Implements IPage(Of TParent).Parent

		Get
			Return DirectCast(MyBase.Parent, TParent)
		End Get
		Set(value As TParent)
			MyBase.Parent = value
		End Set
	End Property
End Class

Public MustInherit Class NavigatePageViewModel
	Inherits PageViewModel
	Implements INavigateTo

	Protected Sub New()
		MyBase.New(Nothing)
	End Sub

	Public MustOverride Function OnNavigate() As Task Implements INavigateTo.OnNavigate
End Class

Public MustInherit Class PageViewModel
	Inherits NavigationViewModel
	Implements IPage
	Implements ITitle
	Implements IBusy
	Implements IIcon

	''' <summary>
	''' Closing is enabled only while the page is not busy, unless a subclass overrides
	''' WhenCanClose.
	''' </summary>
	Public ReadOnly Property CloseCommand As IObservableCommand = ParamlessCommand(Sub() RequestClose(), WhenCanClose)
	Public ReadOnly Property CloseCommandDescription As CommandViewModel = New CommandViewModel(CloseCommand, GetType(My.Resources.Labels), "Close")

	Private ReadOnly _Scheduler As IScheduler

	Protected Overridable ReadOnly Property WhenCanClose As IObservable(Of Boolean)
		Get
			Return WhenNotBusy
		End Get
	End Property

	Public ReadOnly Property WhenCloseRequested As IObservable(Of IPage) Implements IPage.WhenCloseRequested
		Get
			' The subject is created on first access. RequestClose emits nothing until something
			' has read this property.
			Return _CloseRequestedSubject.Value.AsObservable()
		End Get
	End Property
	Private ReadOnly _CloseRequestedSubject As New Lazy(Of Subject(Of IPage))(Function() New Subject(Of IPage)())
	Public ReadOnly Property WhenNotBusy As IObservable(Of Boolean)
		Get
			' Each read builds a new observable that maps IsBusy to its negation and, when a
			' scheduler was passed to the constructor, delivers on that scheduler.
			Dim res = Progress.WhenValueChanged(Function(x) x.IsBusy).Select(Function(x) Not x)
			If _Scheduler IsNot Nothing Then res = res.ObserveOn(_Scheduler)
			Return res
		End Get
	End Property

	Public ReadOnly Property WhenClosed As IObservable(Of IPage) Implements IPage.WhenClosed
		Get
			Return _ClosedSubject.Value.AsObservable()
		End Get
	End Property
	Private ReadOnly _ClosedSubject As New Lazy(Of Subject(Of IPage))(Function() New Subject(Of IPage)())

	Private _OnCloseDisposables As CompositeDisposable
	Protected ReadOnly Property OnCloseDisposables As CompositeDisposable
		Get
			' Created on demand. OnNavigatedFrom disposes it and sets it to Nothing, so
			' registrations made after a close go into a new group.
			If _OnCloseDisposables Is Nothing Then _OnCloseDisposables = New CompositeDisposable()
			Return _OnCloseDisposables
		End Get
	End Property

	Private _IsActiveDisposables As CompositeDisposable
	Protected ReadOnly Property IsActiveDisposables As CompositeDisposable
		Get
			' Disposed and reset to Nothing by the constructor's subscription each time IsActive
			' turns false.
			If _IsActiveDisposables Is Nothing Then _IsActiveDisposables = New CompositeDisposable()
			Return _IsActiveDisposables
		End Get
	End Property

	Public ReadOnly Property Commands As New ObservableCollectionExtended(Of CommandViewModel)()

	Private _Parent As IPage
	Public Property Parent As IPage Implements IPage.Parent
		Get
			Return _Parent
		End Get
		Set(value As IPage)
			SetValue(_Parent, value)
		End Set
	End Property

	Private _PropagateNotificationsToParent As Boolean
	Public Property PropagateNotificationsToParent As Boolean
		Get
			Return _PropagateNotificationsToParent
		End Get
		Set(value As Boolean)
			SetValue(_PropagateNotificationsToParent, value)
		End Set
	End Property

	Private _Title As String
	Public Property Title As String Implements ITitle.Title
		Get
			Return _Title
		End Get
		Set(value As String)
			SetValue(_Title, value)
		End Set
	End Property

	Private _Icon As Object
	Public Property Icon As Object Implements IIcon.Icon
		Get
			Return _Icon
		End Get
		Set(value As Object)
			SetValue(_Icon, value)
		End Set
	End Property

	Private _IsLoading As Boolean
	Public Property IsLoading As Boolean Implements IPage.IsLoading
		Get
			Return _IsLoading
		End Get
		Set(value As Boolean)
			SetValue(_IsLoading, value)
		End Set
	End Property

	Private _IsLoaded As Boolean
	Public Property IsLoaded As Boolean Implements IPage.IsLoaded
		Get
			Return _IsLoaded
		End Get
		Set(value As Boolean)
			SetValue(_IsLoaded, value)
		End Set
	End Property

	Private _Progress As ProgressViewModel
	Public ReadOnly Property Progress As ProgressViewModel
		Get
			If _Progress Is Nothing Then
				_Progress = New ProgressViewModel()
				' After any property change on this page's progress, its properties are synced
				' with the parent page's progress, but only when Parent is a PageViewModel.
				_Progress.WhenAnyPropertyChanged().Subscribe(Sub(x)
																Dim parentPage = TryCast(Me.Parent, PageViewModel)
																If parentPage IsNot Nothing Then Progress.SyncProperties(parentPage.Progress)
															End Sub)
			End If
			Return _Progress
		End Get
	End Property

	Public Property IsBusy As Boolean Implements IBusy.IsBusy
		Get
			Return Progress.IsBusy
		End Get
		Set(value As Boolean)
			' IsBusy has no field of its own, so the change is raised here by hand after it is
			' written to Progress.
			Progress.IsBusy = value
			RaisePropertyChanged()
		End Set
	End Property


	Private _IsActive As Boolean
	Public Property IsActive As Boolean Implements IPage.IsActive
		Get
			Return _IsActive
		End Get
		Set(value As Boolean)
			SetValue(_IsActive, value)
		End Set
	End Property

	''' <summary>
	''' The order here matters. The notification is cleared and the flags are reset before OnClose
	''' runs, WhenClosed fires after OnClose, and the close disposables are released last.
	''' </summary>
	Public Sub OnNavigatedFrom() Implements INavigateFrom.OnNavigatedFrom
		ClearNotificationMessage()
		Me.IsActive = False
		Me.IsLoading = False
		Me.IsLoaded = False
		Me.OnClose()
		' This emits only if WhenClosed has been read at some point.
		If _ClosedSubject.IsValueCreated Then _ClosedSubject.Value.OnNext(Me)
		_OnCloseDisposables?.Dispose()
		_OnCloseDisposables = Nothing
	End Sub

	Protected Overridable Sub OnClose()
	End Sub

	Public Sub DeactivateCloseAndDispose()
		' Setting IsActive first releases the IsActive disposables before the close steps run.
		Me.IsActive = False
		OnNavigatedFrom()
		Me.Dispose()
	End Sub

	Public Sub RequestClose()
		' Clearing the notification also clears the parent's copy when propagation is on.
		Me.Notification = Nothing
		If _CloseRequestedSubject.IsValueCreated Then _CloseRequestedSubject.Value.OnNext(Me)
	End Sub

	Protected Sub DisplayNotificationMessage(message As String, Optional type As NotificationMessageType = NotificationMessageType.Error)
		Me.Notification = New NotificationMessage(message, type)
	End Sub

	Protected Sub ClearNotificationMessage()
		Me.Notification = Nothing
	End Sub

	''' <summary>
	''' Closes the previous child and resets its flags. It then loads the new child: IsLoading stays
	''' true while OnNavigate runs, and success sets IsLoaded and IsActive. An exception does not
	''' reach the caller; its message becomes the child's notification, and IsActive is left
	''' unchanged.
	''' </summary>
	Protected Async Function NavigateToChild(Of T As {IPage, INavigateTo})(previous As T, current As T) As Task
		If previous IsNot Nothing Then
			previous.OnNavigatedFrom()
			previous.IsActive = False
			previous.IsLoaded = False
		End If

		If current IsNot Nothing Then
			Try
				current.IsLoading = True
				Await current.OnNavigate()
				current.IsLoaded = True
				current.IsActive = True
			Catch ex As Exception
				current.Notification = New NotificationMessage(ex.Message)
				current.IsLoaded = False
			Finally
				current.IsLoading = False
			End Try

		End If
	End Function

	Protected Async Function NavigateToChild(Of TParam)(previous As IPage, current As IPage, param As TParam) As Task
		If previous IsNot Nothing Then
			previous.OnNavigatedFrom()
			previous.IsActive = False
			previous.IsLoaded = False
		End If

		If current IsNot Nothing Then
			Try
				current.IsLoading = True
				' The type check is inside the Try, so a child of the wrong type also ends up as a
				' notification rather than an exception.
				If Not TypeOf current Is INavigateTo(Of TParam) Then Throw New InvalidOperationException("current must implement INavigateTo(Of TParam)")
				Await DirectCast(current, INavigateTo(Of TParam)).OnNavigate(param)
				current.IsLoaded = True
				current.IsActive = True
			Catch ex As Exception
				current.Notification = New NotificationMessage(ex.Message)
				current.IsLoaded = False
			Finally
				current.IsLoading = False
			End Try

		End If
	End Function

	Protected Function GetCommand(cmd As ICommand) As CommandViewModel
		' Matches by reference. First throws InvalidOperationException if no CommandViewModel
		' wraps cmd.
		Return Commands.Where(Function(x) x.Command Is cmd).First()
	End Function

	Public Sub New(Optional scheduler As IScheduler = Nothing)
		_Scheduler = scheduler

		' The page's notification is copied to Parent only while a parent is set and
		' PropagateNotificationsToParent is true. Changes made while either condition is false are
		' not sent later.
		Me.WhenPropertyChanged(Function(x) x.Notification).Where(Function(x) Parent IsNot Nothing AndAlso PropagateNotificationsToParent) _
															.Select(Function(x) Notification) _
															.Subscribe(Sub(x) Parent.Notification = x) _
															.DisposeWith(Me)

		' Navigation requests raised by this page are handed to the parent's Navigation, and are
		' ignored while there is no parent.
		Me.WhenNavigateRequested.Where(Function(x) Parent IsNot Nothing).Subscribe(Sub(x) Parent.Navigation.Navigate(x))

		Me.WhenPropertyChanged(Function(x) x.IsActive).Where(Function(x) Not IsActive).Subscribe(Sub(x)
																									_IsActiveDisposables?.Dispose()
																									_IsActiveDisposables = Nothing
																								End Sub) _
			   .DisposeWith(Me)
	End Sub
End Class
End Namespace
