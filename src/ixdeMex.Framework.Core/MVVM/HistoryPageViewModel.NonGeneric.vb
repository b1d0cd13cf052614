' Implements a browser-style page host with a back stack, a forward stack and a list of every live
' page. Navigation requests for this instance's context arrive through View, which pushes onto the
' history and discards the forward stack. Back, Forward, Home and ViewHistory only move items
' between the two stacks. The last history entry is always mirrored into Current, which drives
' page activation. Pages that leave both stacks are navigated away from and disposed through
' Remove.
Imports System.Reactive
Imports System.Reactive.Linq
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
    Public Class HistoryPageViewModel
        Inherits PageViewModel
        Public Sub New(context As Navigation.NavigationContext)
            MyBase.New()
            If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
            _NavigationContext = context
            ' Only requests whose Context is the very instance passed in are shown here, so
            ' several hosts can share one request stream.
            WhenNavigateRequested.Where(Function(x) x.Context Is context).GetTargetInstance(Of Object)().Subscribe(Sub(x) View(x)).
                DisposeWith(Me)
            ' Back and Home need at least two history entries, so the first page shown can never
            ' be popped by these commands.
            _BackCommand = ObservableCommand.Create(AddressOf Back, _HistoryInternal.WhenCollectionChanged(False).Select(Function(x) x.Sender.Count >= 2), Nothing).DisposeWith(Me)
            _ForwardCommand = ObservableCommand.Create(AddressOf Forward, _ForwardHistoryInternal.WhenCollectionNotEmpty(), Nothing).DisposeWith(Me)
            _HomeCommand = ObservableCommand.Create(AddressOf Home, _HistoryInternal.WhenCollectionChanged(False).Select(Function(x) x.Sender.Count >= 2), Nothing).DisposeWith(Me)
            _ViewHistoryCommand = ObservableCommand.Create(AddressOf ViewHistory, Me.WhenPropertyIsNotNull(Function(x) x.HistorySelectedItem), Nothing).DisposeWith(Me)
            ' Current is updated synchronously on every history change; the loop in ViewHistory
            ' depends on this to terminate.
            _HistoryInternal.WhenCollectionChanged(False).Subscribe(Sub(x) Current = x.Sender.LastOrDefault).DisposeWith(Me)
            ' Pairing with the previous value deactivates the page being left and activates the
            ' new one, skipping either side that is not IActivatable.
            Dim currentPage = Me.WhenValueChanged(Function(x) x.Current, True, Nothing).PairWithPrevious().[TryCast](Of IActivatable)()
            currentPage.WhenHasPrevious(Sub(x) x.IsActive = False).WhenHasCurrent(Sub(x) x.IsActive = True).Subscribe().DisposeWith(Me)

            ' Switch keeps only the close stream of the page that is current now, so close
            ' requests from pages further back are ignored.
            Dim currentWhenClose = Me.WhenValueChanged(Function(x) x.Current, False, Nothing).Select(Function(x) TryCast(x, IPage)).
                Select(Function(x) If(x Is Nothing, Observable.Empty(Of IPage)(), x.WhenCloseRequested)).Switch()
            ' Going back moves the closing page onto the forward stack, and clearing that stack
            ' then navigates from it and disposes it.
            currentWhenClose.Do(Sub() BackCommand.TryExecute(Nothing)).Subscribe(Sub() ClearForwardHistory()).DisposeWith(Me)
        End Sub

        Private ReadOnly _HistoryInternal As New DynamicData.Binding.ObservableCollectionExtended(Of Object)
        Private ReadOnly _ForwardHistoryInternal As New DynamicData.Binding.ObservableCollectionExtended(Of Object)
        ''' <summary>
        ''' Holds every page still in either stack, in the order they were first viewed.
        ''' </summary>
        Private ReadOnly _ItemsInternal As New DynamicData.Binding.ObservableCollectionExtended(Of Object)
        Private _Current As Object
        Private _ShowBack As Boolean = True
        Private _ShowForward As Boolean = True
        Private _ShowHome As Boolean = True
        Private _HistorySelectedItem As Object

        Public ReadOnly Property NavigationContext As Navigation.NavigationContext

        Public ReadOnly Property BackCommand As IObservableCommand
        Public ReadOnly Property ForwardCommand As IObservableCommand
        Public ReadOnly Property HomeCommand As IObservableCommand
        Public ReadOnly Property ViewHistoryCommand As IObservableCommand

        Public ReadOnly Property History As IReadOnlyList(Of Object)
            Get
                Return _HistoryInternal
            End Get
        End Property

        Public ReadOnly Property Items As IReadOnlyList(Of Object)
            Get
                Return _ItemsInternal
            End Get
        End Property

        Public Property Current As Object
            Get
                Return _Current
            End Get
            Protected Set(value As Object)
                Me.SetValue(_Current, value, Nothing, "Current", False)
            End Set
        End Property

        Public Property ShowBack As Boolean
            Get
                Return _ShowBack
            End Get
            Set(value As Boolean)
                Me.SetValue(_ShowBack, value, Nothing, "ShowBack", False)
            End Set
        End Property

        Public Property ShowForward As Boolean
            Get
                Return _ShowForward
            End Get
            Set(value As Boolean)
                Me.SetValue(_ShowForward, value, Nothing, "ShowForward", False)
            End Set
        End Property

        Public Property ShowHome As Boolean
            Get
                Return _ShowHome
            End Get
            Set(value As Boolean)
                Me.SetValue(_ShowHome, value, Nothing, "ShowHome", False)
            End Set
        End Property

        Public Property HistorySelectedItem As Object
            Get
                Return _HistorySelectedItem
            End Get
            Set(value As Object)
                Me.SetValue(_HistorySelectedItem, value, Nothing, "HistorySelectedItem", False)
            End Set
        End Property

        ''' <summary>
        ''' Pops the newest history entry onto the forward stack, e.g. history [A,B,C] becomes [A,B]
        ''' with forward [C], and Current becomes B.
        ''' </summary>
        Private Sub Back()
            Dim index = Me._HistoryInternal.Count - 1
            Dim item = Me._HistoryInternal(index)
            Me._HistoryInternal.RemoveAt(index)
            Me._ForwardHistoryInternal.Add(item)
        End Sub

        ''' <summary>
        ''' Reverses Back by taking the most recently popped page, so after two Backs from [A,B,C]
        ''' the first Forward restores B.
        ''' </summary>
        Private Sub Forward()
            Dim index = Me._ForwardHistoryInternal.Count - 1
            Dim item = Me._ForwardHistoryInternal(index)
            Me._ForwardHistoryInternal.RemoveAt(index)
            Me._HistoryInternal.Add(item)
        End Sub

        ''' <summary>
        ''' Leaves only the first page in the history, moving the rest onto the forward stack, where
        ''' they stay alive until the next View.
        ''' </summary>
        Private Sub Home()
            Do While Me._HistoryInternal.Count > 1
                Me.Back()
            Loop
        End Sub

        ''' <summary>
        ''' The Contains check prevents popping the whole history when the selected item is not in
        ''' it; each Back updates Current until it is that item.
        ''' </summary>
        Private Sub ViewHistory()
            If Not Me._HistoryInternal.Contains(Me.HistorySelectedItem) Then Exit Sub
            Do While Me.Current IsNot Me.HistorySelectedItem
                Me.Back()
            Loop
        End Sub

        ''' <summary>
        ''' Viewing D from history [A,B] with forward [C] gives history [A,B,D], disposes C and
        ''' removes it from Items, then appends D to Items.
        ''' </summary>
        Public Sub View(item As Object)
            If item Is Nothing Then Exit Sub

            If TypeOf item Is IHasParentPage Then
                DirectCast(item, IHasParentPage).Parent = Me
            End If

            Me._HistoryInternal.Add(item)
            Me.ClearForwardHistory()

            Me._ItemsInternal.Add(item)
        End Sub

        ''' <summary>
        ''' Removes entries from newest to oldest, so pages are navigated from in reverse order of
        ''' viewing.
        ''' </summary>
        Private Sub ClearHistory()
            Do While Me._HistoryInternal.Count >= 1
                Dim item = Me._HistoryInternal(Me._HistoryInternal.Count - 1)
                Me._HistoryInternal.Remove(item)
                Me._ItemsInternal.Remove(item)
                Me.Remove(item)
            Loop
        End Sub

        Private Sub ClearForwardHistory()
            Do While Me._ForwardHistoryInternal.Count >= 1
                Dim item = Me._ForwardHistoryInternal(Me._ForwardHistoryInternal.Count - 1)
                Me._ForwardHistoryInternal.Remove(item)
                Me._ItemsInternal.Remove(item)
                Me.Remove(item)
            Loop
        End Sub

        ''' <summary>
        ''' The forward stack is emptied before the history, so pages further ahead are released
        ''' first.
        ''' </summary>
        Public Sub Clear()
            ClearForwardHistory()
            ClearHistory()
        End Sub

        Protected Overrides Sub OnClose()
            Me.Clear()
        End Sub

        ''' <summary>
        ''' PerformNavigateFrom runs before Dispose, so a page can still use its state while being
        ''' navigated from.
        ''' </summary>
        Private Sub Remove(item As Object)
            Dim navigateFrom = TryCast(item, Navigation.INavigateFrom)
            If TypeOf item Is Navigation.INavigateFrom Then
                navigateFrom.PerformNavigateFrom()
            End If
            TryCast(item, IDisposable)?.Dispose()
        End Sub
    End Class
End Namespace
