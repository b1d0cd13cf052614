Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Collections
Imports DynamicData.Binding
Imports System.Reactive.Disposables
Imports System.Reactive

Namespace MVVM
    ''' <summary>
    ''' A simple class for history navigation and  with a history
    ''' Navigation requests for child pages are handled here; all others are
    ''' redirected to the underlying Navigation Framework.
    ''' 
    ''' This type is what most Viewmodel which has child pages should use.
    ''' Use the HistoryNavigationViewModel to simply reflect a HistoryNavigation 
    ''' from a parent
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HistoryNavigationPersistantViewModel(Of T As Class)
        Inherits NavigationViewModel
        Implements IHistoryNavigation


        ''' <summary>
        ''' Pages in visit order. Once Current is set it is always one of these entries, and entries
        ''' after it are the forward history.
        ''' </summary>
        Private ReadOnly _History As List(Of T)

        Private ReadOnly _Items As ObservableCollectionExtended(Of T)
        Private ReadOnly _BackCommand As IObservableCommand
        Private ReadOnly _ForwardCommand As IObservableCommand
        ''' <summary>
        ''' Creates a new instance of the HistoryNavigationPersistantViewModel
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            _History = New List(Of T)
            _Items = New ObservableCollectionExtended(Of T)
            'Setup navigation commands
            Dim HasHistoryObservable = Me.WhenValueChanged(Function(x) x.Current)

            ' Both command conditions are re-evaluated only when Current changes, so history must
            ' be updated before Current is assigned.
            _BackCommand = ObservableCommand.Create(AddressOf Back,
                                                    HasHistoryObservable.Select(Function(x) _History.IndexOf(x) > 0)).DisposeWith(Me)
            ' Forward is available while Current is not the newest entry.
            _ForwardCommand = ObservableCommand.Create(AddressOf Forward, HasHistoryObservable.Select(Function(x) x IsNot _History.LastOrDefault)).DisposeWith(Me)

            'If items contained in this viewmodel are itself Navigate providers and 
            'They want to execute their own navigation we'll handle it
            Dim itemCollectionChanged = Items.WhenCollectionChanged
            ' Switch drops the merged subscription to the previous children on every collection
            ' change, so removed pages stop routing requests here.
            itemCollectionChanged.
                Select(Function(__) Items.OfType(Of INavigate).Select(Function(x) x.WhenNavigateRequested).Merge).
                Switch.
                Subscribe(AddressOf PerformNavigation) _
                    .DisposeWith(Me)


            'If viewmodels can redirect to history navigations then we'll redirect this 
            'viewmodels history custom command here

            itemCollectionChanged.
                SelectMany(Function(__) Items.OfType(Of IHasHistoryNavigation)).
                Subscribe(Sub(x) x.History = Me).DisposeWith(Me)

        End Sub

#Region "History Navigation Implementation"
        Public ReadOnly Property BackCommand As IObservableCommand Implements IHistoryNavigation.BackCommand
            Get
                Return _BackCommand
            End Get
        End Property

        Public ReadOnly Property ForwardCommand As IObservableCommand Implements IHistoryNavigation.ForwardCommand
            Get
                Return _ForwardCommand
            End Get
        End Property

        Public ReadOnly Property Items As ObservableCollectionExtended(Of T)
            Get
                Return _Items
            End Get
        End Property

        Private _Current As T
        Public Property Current As T
            Get
                Return _Current
            End Get
            Private Set(ByVal value As T)
                Me.SetValue(_Current, value)
            End Set
        End Property

        Private _Context As NavigationContext
        Public Property Context As NavigationContext
            Get
                Return _Context
            End Get
            Set(value As NavigationContext)
                Me.SetValue(_Context, value)
            End Set
        End Property
        Public Function WithContext(context As NavigationContext) As HistoryNavigationPersistantViewModel(Of T)
            Me.Context = context
            Return Me
        End Function

        ''' <summary>
        ''' Throws when Items is empty or the first item isn't INavigateTo. The page is recorded in
        ''' history before navigation runs.
        ''' </summary>
        Public Async Function NavigateToFirstAsync() As Task
            Dim vm = _Items.FirstOrDefault
            Dim navigateable = TryCast(vm, INavigateTo)
            If navigateable Is Nothing Then Throw New Exception("Initial page doesn't implement INavigateTo")

            SetCurrentWithHistory(vm)

            'Redirect navigation
            Await (New NavigationRequest(Me, navigateable.GetType, Nothing, Me.Context)).NavigateToAsync(navigateable)
        End Function

        Private Async Sub PerformNavigation(request As NavigationRequest)
            'First try to see if a child page wants to handle navigation, if so don't allow this navigation
            Dim vm = _Items.
                Where(Function(x) x.GetType = request.Target).
                FirstOrDefault

            ' Handled locally only for a child of exactly the requested type, and only when the
            ' request carries this same context instance or this view-model has none; otherwise
            ' the app's navigation service handles it.
            If vm IsNot Nothing AndAlso
                ((request.Context Is Context) OrElse (Context Is Nothing)) Then
                SetCurrentWithHistory(vm)
                Await request.NavigateToAsync(vm)
            Else
                Navigation.Navigate(request)
            End If
        End Sub

#End Region

#Region "Private methods"
        ''' <summary>
        ''' Performs all necessary history management when transitioning to a new page
        ''' </summary>
        ''' <param name="page"></param>
        ''' <remarks></remarks>
        Private Sub SetCurrentWithHistory(page As T)
            'Manage history
            'history can navigate back and forth in already opened pages
            If _History.Contains(page) Then
                ' Already visited: drop every newer entry, newest first, until the page is
                ' reached. Example: [A, B, C, D] going to B leaves [A, B].
                For i = _History.Count - 1 To 0 Step -1
                    If _History(i) Is page Then Exit For
                    _History.RemoveAt(i)
                Next
            Else
                _History.Add(page)
            End If
            ' Assigned last so the command conditions, which read the history when Current
            ' changes, see the updated list.
            Current = page
        End Sub

        Private Sub Back()
            ' History is not trimmed here, so Forward can return. Needs Current to be present and
            ' not first, matching BackCommand's condition.
            Dim i = _History.IndexOf(Current)
            Current = _History(i - 1)
        End Sub
        Private Sub Forward()
            Dim i = _History.IndexOf(Current)
            ' Needs Current to be present and not last, matching ForwardCommand's condition.
            Current = _History(i + 1)
        End Sub
#End Region
    End Class

End Namespace
