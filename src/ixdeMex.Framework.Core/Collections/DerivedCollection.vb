' Maintains a read-only, observable projection of a source sequence: each source item that passes
' a filter is mapped through a selector and placed either in source order or by a comparison
' function. The constructor fills the view, and then Attach subscribes to source collection
' changes, to property changes that affect filtering or ordering, and to an optional reset signal.
' Every change handler edits the map and the item list together, so that map entry i stays the
' source index of view item i. Dispose ends all subscriptions and can also dispose the source.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM
Namespace Collections
Public Class DerivedCollection(Of TSource, TValue)
    Inherits ReadOnlyObservableCollection(Of TValue)
    Implements IDerivedCollection(Of TSource, TValue)

    ''' <summary>
    ''' Holds each subscription made in Attach; it is disposed and set to Nothing in Dispose.
    ''' </summary>
    Private _Disposables As New CompositeDisposable

    Private ReadOnly _Selector As Func(Of TSource, TValue)
    ''' <summary>
    ''' Defaults to accepting every item, so a Nothing filter argument still leaves a callable
    ''' delegate.
    ''' </summary>
    Private ReadOnly _Filter As Func(Of TSource, Boolean) = Function(x) True
    ''' <summary>
    ''' Names of source-item properties whose change re-runs the filter; when Nothing, filter
    ''' results are computed only as items are added.
    ''' </summary>
    Private ReadOnly _FilterProperties As String()
    ''' <summary>
    ''' Compares two view values; when Nothing, view order follows source order instead.
    ''' </summary>
    Private ReadOnly _Orderer As Func(Of TValue, TValue, Integer)
    Private ReadOnly _OrdererProperties As String()
    Private ReadOnly _SignalReset As IObservable(Of Unit)
    ''' <summary>
    ''' Defaults to the current-thread scheduler; source change events and reset signals are
    ''' observed on it.
    ''' </summary>
    Private ReadOnly _Scheduler As IScheduler = Concurrency.Scheduler.CurrentThread
    Private ReadOnly _SourceCopy As New List(Of TSource)
    ''' <summary>
    ''' Parallel to _Items: entry i is the source index of view item i. Without an orderer its
    ''' entries stay ascending, which lets a binary search place new items.
    ''' </summary>
    Private ReadOnly _Map As New IndexToSourceIndexMap
    ''' <summary>
    ''' The same BindableCollection handed to the base class, so edits made through it surface as
    ''' this collection's change notifications.
    ''' </summary>
    Private ReadOnly _Items As BindableCollection(Of TValue)

    Public Sub New(source As IEnumerable(Of TSource), selector As Func(Of TSource, TValue),
                   Optional filter As Func(Of TSource, Boolean) = Nothing, Optional liveFilterProperties As IEnumerable(Of String) = Nothing,
                   Optional orderer As Func(Of TValue, TValue, Integer) = Nothing, Optional liveOrdererProperties As IEnumerable(Of String) = Nothing,
                   Optional signalReset As IObservable(Of Unit) = Nothing, Optional scheduler As IScheduler = Nothing)
        MyBase.New(New BindableCollection(Of TValue))
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))

        _Source = source
        ' Recovers the typed inner list from the base class's Items so it can be edited directly.
        _Items = CType(Items, BindableCollection(Of TValue))
        _Selector = selector


        If filter IsNot Nothing Then _Filter = filter
        If liveFilterProperties IsNot Nothing Then _FilterProperties = liveFilterProperties.ToArray()

        _Orderer = orderer
        If liveOrdererProperties IsNot Nothing Then _OrdererProperties = liveOrdererProperties.ToArray()

        _SignalReset = signalReset
        If scheduler IsNot Nothing Then _Scheduler = scheduler

        ' The initial fill runs before Attach and with an empty map, so each source item is
        ' evaluated once and gets a source index equal to its position.
        AddItems(Source, 0)
        Attach()
    End Sub

    Private _DisposeSource As Boolean
    Public Property DisposeSource As Boolean Implements IDerivedCollection(Of TSource, TValue).DisposeSource
        Get
            Return _DisposeSource
        End Get
        Set(value As Boolean)
            _DisposeSource = value
        End Set
    End Property

    Private _Source As IEnumerable(Of TSource)
    Public ReadOnly Property Source As IEnumerable(Of TSource) Implements IDerivedCollection(Of TSource, TValue).Source
        Get
            Return _Source
        End Get
    End Property

    Private Sub Attach()
        'Source
        If TypeOf _Source Is INotifyCollectionChanged Then
            Dim notifier = CType(_Source, INotifyCollectionChanged)
            Dim collectionChanged = Observable.FromEventPattern(Of NotifyCollectionChangedEventHandler,
                NotifyCollectionChangedEventArgs)(
                    Sub(x)
                        AddHandler notifier.CollectionChanged, x
                    End Sub,
                    Sub(x)
                        RemoveHandler notifier.CollectionChanged, x
                    End Sub
            )
            ' Source changes are marshalled to _Scheduler before they touch the map and items.
            collectionChanged.Select(Function(x) x.EventArgs).ObserveOn(_Scheduler).Subscribe(AddressOf OnSourceCollectionChanged).DisposeWith(_Disposables)

            If _FilterProperties IsNot Nothing Then
                ' On each source collection change, and once at start through StartWithUnit, the
                ' merged stream of property changes is rebuilt from the current source items;
                ' Switch drops the subscriptions made for the previous item set. Items that do not
                ' implement INotifyPropertyChanged are not watched.
                collectionChanged.ToUnit.StartWithUnit() _
                                            .Select(Function(__) Source.OfType(Of INotifyPropertyChanged) _
                                            .Select(Function(x) x.WhenPropertyChangedByName(_FilterProperties)) _
                                            .Merge()) _
                                            .Switch() _
                                            .Subscribe(Sub(x) OnSourceItemPropertyChanged(x.Sender, x.EventArgs)) _
                                            .DisposeWith(_Disposables)
            End If
        End If

        'Orderer
        If _Orderer IsNot Nothing AndAlso _OrdererProperties IsNot Nothing Then
            ' Uses the same rebuild pattern as for filters, but over this collection's own values,
            ' and only when both an orderer and the properties to watch are given.
            Dim collectionChanged = Me.WhenCollectionChanged(False).ToUnit().StartWithUnit()
            collectionChanged.Select(Function(__) Me.OfType(Of INotifyPropertyChanged) _
                                             .Select(Function(x) x.WhenPropertyChangedByName(_OrdererProperties)) _
                                             .Merge()) _
                            .Switch() _
                            .Subscribe(Sub(x) OnDestinationItemPropertyChanged(x.Sender, x.EventArgs)) _
                            .DisposeWith(_Disposables)
        End If

        'SignalReset
        If _SignalReset IsNot Nothing Then
            ' Each signal rebuilds the whole view from the source on _Scheduler.
            _SignalReset.ObserveOn(_Scheduler) _
                        .Subscribe(Sub(x) Reset()) _
                        .DisposeWith(_Disposables)
        End If
    End Sub

    ''' <summary>
    ''' Re-runs the filter for an item whose watched property changed. Because the same item may
    ''' occur at several source positions, each position is checked, and the item is inserted or
    ''' removed only where its membership differs from the new filter result.
    ''' </summary>
    Private Sub OnSourceItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If _FilterProperties.Contains(e.PropertyName) Then
            Dim item = DirectCast(sender, TSource)
            Dim flag = _Filter.Invoke(item) ' Should be in?
            For Each sIndex In GetIndicesForSourceItem(item)

                ' A negative result means that no view item currently maps to this source index.
                Dim flag2 = _Map.GetIndexFromSourceIndex(sIndex) >= 0   ' Is In?

                If flag AndAlso Not flag2 Then
                    ' should be in but isn't.
                    Dim value = _Selector.Invoke(item)
                    Dim dIndex = PositionForNewItem(sIndex, value)
                    _Map.Insert(dIndex, sIndex)
                    _Items.Insert(dIndex, value)
                ElseIf Not flag AndAlso flag2 Then
                    ' should not be in but is.
                    Dim dIndex = _Map.GetIndexFromSourceIndex(sIndex)
                    _Map.RemoveAt(dIndex)
                    _Items.RemoveAt(dIndex)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Repositions a view item after a sort-relevant property changed. IndexOf finds the first
    ''' occurrence, so a value present twice is handled at its first position. The map and items are
    ''' moved by the same pair of indices so they stay aligned.
    ''' </summary>
    Private Sub OnDestinationItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If _OrdererProperties IsNot Nothing AndAlso _OrdererProperties.Contains(e.PropertyName) Then
            Dim item = DirectCast(sender, TValue)
            Dim index = _Items.IndexOf(item)

            ' The neighbour check avoids a search when the item is still in order.
            If Not CanItemStayAtPosition(item, index) Then
                Dim sIndex = _Map(index)
                Dim nIndex = NewPositionForExistingItem(sIndex, index, item)
                _Map.RemoveAt(index)
                _Map.Insert(nIndex, sIndex)
                _Items.Move(index, nIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Move is handled as a single item going from OldStartingIndex to NewStartingIndex. Add,
    ''' Remove and Replace all go through remove-then-add; for Add, OldItems is Nothing, so only the
    ''' add step acts.
    ''' </summary>
    Private Sub OnSourceCollectionChanged(e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Move
                If e.OldStartingIndex <> e.NewStartingIndex Then
                    MoveItems(e.OldStartingIndex, e.NewStartingIndex)
                End If
            Case NotifyCollectionChangedAction.Reset
                [Reset]()
            Case Else
                RemoveItems(e.OldItems, e.OldStartingIndex)
                AddItems(e.NewItems, e.NewStartingIndex)
        End Select
    End Sub

    ''' <summary>
    ''' Updates the view for a source move. With an orderer, position depends only on the value, so
    ''' only the stored source index changes. Without one, view order mirrors source order, so the
    ''' item may have to move to where its new source index fits among its neighbours.
    ''' </summary>
    Private Sub MoveItems(oldIndex As Integer, newIndex As Integer)
        ' Looked up before the map is adjusted, while the map can still be searched by oldIndex.
        Dim index = _Map.GetIndexFromSourceIndex(oldIndex)
        _Map.MoveSourceIndexInMap(oldIndex, newIndex)

        ' And the destination collection
        If index <> -1 Then
            If _Orderer Is Nothing Then
                Dim correctIndex = NewPositionForExistingItem(Of Integer)(_Map, newIndex, index)
                If correctIndex <> index Then
                    _Map.RemoveAt(index)
                    _Map.Insert(correctIndex, newIndex)
                    _Items.Move(index, correctIndex)
                Else
                    _Map(index) = newIndex
                End If
            Else
                _Map(index) = newIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Source indices are looked up at their pre-removal values (index, index+1, ...) and shifted
    ''' only afterwards. Example: removing two items at source index 3 checks indices 3 and 4, then
    ''' calls ShiftIndicesAtOrOverThreshold(5, -2) for the later entries.
    ''' </summary>
    Private Sub RemoveItems(items As System.Collections.IEnumerable, index As Integer)
        If items Is Nothing Then Exit Sub

        Dim removedCount = 0
        ' Items absent from the view still count, since they occupy source positions.
        For Each item As TSource In items
            Dim dIndex = _Map.GetIndexFromSourceIndex(index + removedCount)
            If dIndex <> -1 Then
                _Map.RemoveAt(dIndex)
                Dim value = _Items(dIndex)
                _Items.RemoveAt(dIndex)
            End If
            removedCount += 1
        Next
        _Map.ShiftIndicesAtOrOverThreshold(index + removedCount, -removedCount)
    End Sub

    ''' <summary>
    ''' Makes room first: stored source indices at or after index are raised by the number of new
    ''' items, so the inserted range index..index+n-1 is free. Example: inserting 2 items at index 1
    ''' turns a stored 1 into 3. Each new item that passes the filter is then projected and placed.
    ''' </summary>
    Private Sub AddItems(items As System.Collections.IEnumerable, index As Integer)
        If items Is Nothing Then Exit Sub

        ' Copies the items so their count and indexing stay fixed while the map is edited.
        Dim newItems As List(Of TSource) = items.Cast(Of TSource).ToList()
        _Map.ShiftIndicesAtOrOverThreshold(index, newItems.Count)

        For i = 0 To newItems.Count - 1
            Dim newItem = newItems(i)
            If _Filter.Invoke(newItem) Then
                Dim value = _Selector.Invoke(newItem)
                Dim sIndex = index + i
                Dim dIndex = PositionForNewItem(sIndex, value)
                _Map.Insert(dIndex, sIndex)
                _Items.Insert(dIndex, value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds everything from the current source; the rebuild runs inside the scope returned by
    ''' SuppressChangeNotifications, which is disposed once it finishes.
    ''' </summary>
    Public Sub [Reset]()
        Using _Items.SuppressChangeNotifications()
            Clear()
            AddItems(Source, 0)
        End Using
    End Sub

    Private Sub Clear()
        _SourceCopy.Clear()
        _Map.Clear()
        _Items.Clear()
    End Sub

    ''' <summary>
    ''' Scans the source linearly and returns every position whose item matches by the shared
    ''' Object.Equals, which handles Nothing on either side; the list is empty when the item is
    ''' absent.
    ''' </summary>
    Private Function GetIndicesForSourceItem(item As TSource) As List(Of Integer)
        Dim indices As New List(Of Integer)()
        Dim index = 0
        For Each i In Source
            If Equals(i, item) Then
                indices.Add(index)
            End If

            index += 1
        Next
        Return indices
    End Function

    ''' <summary>
    ''' Without an orderer, the map's ascending source indices are searched for sourceIndex, so the
    ''' view keeps source order; with one, the view's own values are searched for value.
    ''' </summary>
    Private Function PositionForNewItem(sourceIndex As Integer, value As TValue) As Integer
        If _Orderer Is Nothing Then
            Return PositionForNewItem(Of Integer)(_Map, sourceIndex, AddressOf Comparer(Of Integer).Default.Compare)
        Else
            Return PositionForNewItem(Of TValue)(Me, 0, Count, value, _Orderer)
        End If
    End Function

    Friend Shared Function PositionForNewItem(Of T)(list As IList(Of T), item As T, orderer As Func(Of T, T, Integer)) As Integer
        Return PositionForNewItem(list, 0, list.Count, item, orderer)
    End Function

    ''' <summary>
    ''' Returns the insert position within list(index)..list(index+count-1), given that this range
    ''' is sorted by orderer, which is called as orderer(existing, item). An element equal to item
    ''' yields that element's position, so the new item goes in front of it.
    ''' </summary>
    Friend Shared Function PositionForNewItem(Of T)(list As IList(Of T), index As Integer, count As Integer, item As T, orderer As Func(Of T, T, Integer)) As Integer
        ' If list is empty, the Item goes at Index.
        ' If list has one element, the item goes before that element if <= 0, after otherwise.
        ' If more than one element, use binary search.

        If count = 0 Then Return index
        If count = 1 Then
            If orderer(list(index), item) >= 0 Then Return index
            Return index + 1
        End If
        ' The item sorts before the whole range.
        If orderer(list(index), item) >= 1 Then Return index

        Dim left = index
        Dim right = index + count - 1

        While left <= right
            ' The / operator yields a Double and CInt rounds halves to even, so half may be either
            ' middle element; it still lies between left and right, so the loop ends.
            Dim half = CInt(left + (right - left) / 2)
            Dim comparison = orderer(list(half), item)
            If comparison = 0 Then
                Return half
            ElseIf comparison < 0 Then
                left = half + 1
            Else
                right = half - 1
            End If
        End While
        ' left is the first position whose element sorts after item. Example: [1,3,5] with item 4:
        ' half 1 gives 3<4, so left=2; half 2 gives 5>4, so right=1; the result is 2.
        Return left
    End Function

    ''' <summary>
    ''' Chooses the same ordering rule as PositionForNewItem: values when there is an orderer,
    ''' source indices otherwise.
    ''' </summary>
    Private Function NewPositionForExistingItem(sourceIndex As Integer, currentIndex As Integer, item As TValue) As Integer
        If _Orderer IsNot Nothing Then Return NewPositionForExistingItem(Of TValue)(Me, item, currentIndex, _Orderer)
        Return NewPositionForExistingItem(Of Integer)(_Map, sourceIndex, currentIndex)
    End Function

    ''' <summary>
    ''' Finds where the item at currentIndex belongs, assuming the rest of the list is sorted. It
    ''' compares against one neighbour (the previous one, or the next one at index 0) and searches
    ''' only the side the item must move to. The search runs with the item still in the list, so a
    ''' result after currentIndex is reduced by one to give the Move target.
    ''' </summary>
    Friend Shared Function NewPositionForExistingItem(Of T)(list As IList(Of T), item As T, currentIndex As Integer, Optional orderer As Func(Of T, T, Integer) = Nothing) As Integer
        ' For speed of execution in large lists, it is assumed that the list is ordered, so only adjacent elements are compared.
        If list.Count = 1 Then Return 0
        Dim previousIndex = currentIndex - 1
        Dim nextIndex = currentIndex + 1
        Dim existingItem = list(If(previousIndex >= 0, previousIndex, nextIndex))
        If orderer Is Nothing Then orderer = AddressOf Comparer(Of T).Default.Compare
        Dim comparison = orderer(item, existingItem)
        ' right starts at Count, so the search range after the item runs to the end of the list.
        Dim left = 0, right = list.Count
        If comparison = 0 Then Return currentIndex
        If comparison > 0 Then
            left = nextIndex
        Else
            ' The range 0..previousIndex-1 excludes the previous neighbour; if the item sorts
            ' after all of it, the result previousIndex places it just before that neighbour.
            right = previousIndex
        End If
        ' There are no elements on the chosen side, so the item is already at that end and stays.
        If left = list.Count OrElse right < 0 Then Return currentIndex
        Dim newIndex = PositionForNewItem(Of T)(list, left, right - left, item, orderer)
        ' Example: [2,9,4,6] with 9 at index 1: 9 exceeds 2, searching [4,6] gives 4, minus one
        ' gives 3, and moving index 1 to 3 yields [2,4,6,9].
        Return If(newIndex >= currentIndex, newIndex - 1, newIndex)
    End Function

    ''' <summary>
    ''' Only reached when live ordering is wired, so _Orderer is set.
    ''' </summary>
    Private Function CanItemStayAtPosition(item As TValue, currentIndex As Integer) As Boolean
        ' Check whether item with a changed value can stay at the same position in the list based on preceding and succeeding values.
        ' For speed of execution in large lists, just look at adjacent items.
        ' If orderer results in equality for adjacent items, changing the value to the new one could reorder the list with no PropertyChanged notifications.
        ' This is not checked here for speed, so is considered "undefined behaviour" - either order could result.
        If currentIndex > 0 AndAlso _Orderer(item, Me(currentIndex - 1)) < 0 Then Return False
        If currentIndex < Count - 1 AndAlso _Orderer(item, Me(currentIndex + 1)) > 0 Then Return False
        Return True
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean     ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Ends all subscriptions, then disposes the source only when DisposeSource is set and the
        ' source implements IDisposable; later calls do nothing because disposedValue is already
        ' set.
        If Not Me.disposedValue Then
            If disposing Then
                If _Disposables IsNot Nothing Then
                    _Disposables.Dispose()
                    _Disposables = Nothing
                End If

                If DisposeSource AndAlso (TypeOf Source Is IDisposable) Then CType(Source, IDisposable).Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
    End Sub
#End Region
End Class
End Namespace
