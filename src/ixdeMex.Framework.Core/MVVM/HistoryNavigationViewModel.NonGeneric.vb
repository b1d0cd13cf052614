' Provides back, forward and view-history commands, while the actual moves are left to derived
' classes. Back and forward are enabled by watching CanGoBack and CanGoForward, which only
' subclasses can set. A subclass therefore updates those flags after each move to switch the
' commands on or off. ViewHistory is created without an enabling observable. After a move, a
' subclass calls OnNavigated, and listeners on WhenNavigated receive the navigation type.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports DynamicData.Binding

Namespace MVVM

    ''' <summary>
    ''' Base implementation of HistoryNavigation.
    ''' Non-history commands such as LoadCommand,ReloadCommand, etc are not handled in this viewmodel, however
    ''' you are free to call <see cref="OnNavigated"/> with any <see cref="HistoryNavigationType"/>, so NavType can be used to distinguish between history navigations (back/forward) and non-history navigations (load/reload)
    ''' </summary>
    Public MustInherit Class HistoryNavigationViewModel
        Inherits NavigationViewModel
        Implements IHistoryNavigation

        Public Sub New()
            ' Each command is disposed together with this view model through DisposeWith.
            _BackCommand = ObservableCommand.Create(AddressOf Back, Me.WhenValueChanged(Function(x) x.CanGoBack)).DisposeWith(Me)
            _ForwardCommand = ObservableCommand.Create(AddressOf Forward, Me.WhenValueChanged(Function(x) x.CanGoForward)).DisposeWith(Me)
            _ViewHistoryCommand = ObservableCommand.Create(AddressOf ViewHistory).DisposeWith(Me)
        End Sub

        Public ReadOnly Property BackCommand As IObservableCommand Implements IHistoryNavigation.BackCommand
        Public ReadOnly Property ForwardCommand As IObservableCommand Implements IHistoryNavigation.ForwardCommand
        Public ReadOnly Property ViewHistoryCommand As IObservableCommand

        Private ReadOnly _WhenNavigatedSubject As New Subject(Of HistoryNavigationType)
        ''' <summary>
        ''' This is exposed through AsObservable so outside code can subscribe but cannot push
        ''' values. The subject keeps no past value, so a subscriber only sees navigations reported
        ''' after it subscribed.
        ''' </summary>
        Public ReadOnly Property WhenNavigated As IObservable(Of HistoryNavigationType)
            Get
                Return _WhenNavigatedSubject.AsObservable
            End Get
        End Property

        Private _CanGoBack As Boolean
        Public Property CanGoBack As Boolean
            Get
                Return _CanGoBack
            End Get
            Protected Set(value As Boolean)
                Me.SetValue(_CanGoBack, value, Nothing, NameOf(CanGoBack), False)
            End Set
        End Property

        Private _CanGoForward As Boolean
        Public Property CanGoForward As Boolean
            Get
                Return _CanGoForward
            End Get
            Protected Set(value As Boolean)
                Me.SetValue(_CanGoForward, value, Nothing, NameOf(CanGoForward), False)
            End Set
        End Property

        ''' <summary>
        ''' This starts True and is not tied to CanGoBack in this class; showing and enabling are
        ''' separate settings.
        ''' </summary>
        Private _ShowBack As Boolean = True
        Public Property ShowBack As Boolean
            Get
                Return _ShowBack
            End Get
            Set(value As Boolean)
                Me.SetValue(_ShowBack, value, Nothing, NameOf(ShowBack), False)
            End Set
        End Property

        Private _ShowForward As Boolean = True
        Public Property ShowForward As Boolean
            Get
                Return _ShowForward
            End Get
            Set(value As Boolean)
                Me.SetValue(_ShowForward, value, Nothing, NameOf(ShowForward), False)
            End Set
        End Property

        Protected MustOverride Sub Back()

        Protected MustOverride Sub Forward()

        Protected MustOverride Sub ViewHistory()

        ''' <summary>
        ''' Notify that the current page has navigated with a specific navigation type
        ''' </summary>
        Protected Sub OnNavigated(navType As HistoryNavigationType)
            ' The subject delivers synchronously to the current WhenNavigated subscribers, on the
            ' calling thread.
            _WhenNavigatedSubject.OnNext(navType)
        End Sub

    End Class

End Namespace
