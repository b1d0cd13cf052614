' Wraps an observable collection so that each single-item insert, replace, remove or clear is
' published to four lazily created Rx subjects, one before and one after each change. The range,
' replace-all and sort methods work on the inner Items list directly and then raise one Reset in
' place of per-item CollectionChanged events. The item subjects still see every item in the range
' methods, but only in the sorts. SuppressChangeNotifications holds back all CollectionChanged
' events until the last open scope is disposed, then raises a single Reset. Hooks only publish
' once their When* property has been read, so nothing is sent before the first read.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Reflection
Imports System.Threading
Imports ixdeMex.Framework.Core.MVVM
Imports System.ComponentModel

Namespace Collections
    Public Class BindableCollection(Of T)
        Inherits ObservableCollection(Of T)
        Implements IRangeList
        Implements IRangeList(Of T)
        Implements IBindableObject
        Implements ISortableList(Of T)

        ''' <summary>
        ''' Depth of nested suppression scopes. It is changed with Interlocked but read plainly in
        ''' OnCollectionChanged.
        ''' </summary>
        Private _ResetNotificationCount As Integer
        ''' <summary>
        ''' True when T implements INotifyPropertyChanged. It is computed once per instance from
        ''' type info.
        ''' </summary>
        Private _SupportsChangeTracking As Boolean = _
            GetType(INotifyPropertyChanged).GetTypeInfo().IsAssignableFrom(GetType(T).GetTypeInfo())

        ''' <summary>
        ''' The subjects are created on the first read of the matching When* property. Until then
        ''' the hooks skip OnNext, so they allocate nothing.
        ''' </summary>
        Private ReadOnly _BeforeInsertItem, _AfterInsertItem, _BeforeRemoveItem, _AfterRemoveItem As _
            Lazy(Of Subject(Of T))

        Public Sub New()
            _BeforeInsertItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _AfterInsertItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _BeforeRemoveItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _AfterRemoveItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
        End Sub

        Public Sub New(ByVal collection As IEnumerable(Of T))
            _BeforeInsertItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _AfterInsertItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _BeforeRemoveItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            _AfterRemoveItem =
                New Lazy(Of Subject(Of T))(Function() New Subject(Of T)())
            ' During construction no When* property can have been read yet, so the hooks publish
            ' nothing while the initial items are added.
            CopyFrom(collection)
        End Sub

        ''' <summary>
        ''' Each read wraps the same subject with AsObservable, so subscribers cannot push values
        ''' into it themselves.
        ''' </summary>
        Public ReadOnly Property WhenBeforeInsertItem As IObservable(Of T)
            Get
                Return _BeforeInsertItem.Value.AsObservable()
            End Get
        End Property

        Public ReadOnly Property WhenAfterInsertItem As IObservable(Of T)
            Get
                Return _AfterInsertItem.Value.AsObservable()
            End Get
        End Property

        Public ReadOnly Property WhenBeforeRemoveItem As IObservable(Of T)
            Get
                Return _BeforeRemoveItem.Value.AsObservable()
            End Get
        End Property

        Public ReadOnly Property WhenAfterRemoveItem As IObservable(Of T)
            Get
                Return _AfterRemoveItem.Value.AsObservable()
            End Get
        End Property

        Private Sub CopyFrom(ByVal collection As IEnumerable(Of T))
            Dim startingIndex As Integer = 0
            For Each i In collection
                BeforeInsertItem(startingIndex, i)
                MyBase.Add(i)
                AfterInsertItem(startingIndex, i)
                startingIndex += 1
            Next
        End Sub

        ''' <summary>
        ''' Writes straight to Items, so no per-item hooks or CollectionChanged Add events run.
        ''' Count is not raised, because only the sorts call this and sorting keeps the count the
        ''' same.
        ''' </summary>
        Private Sub InternalReplace(ByVal collection As IEnumerable(Of T))
            Items.Clear()
            For Each item As T In collection
                Items.Add(item)
            Next
            OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
            Me.RaisePropertyChanged("Item[]")
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            BeforeInsertItem(index, item)
            MyBase.InsertItem(index, item)
            AfterInsertItem(index, item)
            Me.RaisePropertyChanged("IsEmpty")
        End Sub

        ''' <summary>
        ''' A replacement is published only on the insert streams, with the new item. The old item
        ''' at that index is not sent to the remove streams.
        ''' </summary>
        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As T)
            BeforeInsertItem(index, item)
            MyBase.SetItem(index, item)
            AfterInsertItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            ' The item is read before the base removal because the index no longer points at it
            ' afterwards.
            Dim item As T = Me(index)
            BeforeRemoveItem(item)
            MyBase.RemoveItem(index)
            AfterRemoveItem(item)
            Me.RaisePropertyChanged("IsEmpty")
        End Sub

        Protected Overrides Sub ClearItems()
            ' An empty collection raises nothing, not even IsEmpty.
            If Count <> 0 Then
                ' A snapshot is needed because the items are gone after MyBase.ClearItems. Every
                ' Before hook runs before the clear and every After hook runs after it.
                Dim removedItems As List(Of T) = Me.ToList()
                For Each item As T In removedItems
                    BeforeRemoveItem(item)
                Next
                MyBase.ClearItems()
                For Each item As T In removedItems
                    AfterRemoveItem(item)
                Next
                Me.RaisePropertyChanged("IsEmpty")
            End If
        End Sub

        Private Sub BeforeInsertItem(ByVal index As Integer, ByVal item As T)
            If _BeforeInsertItem.IsValueCreated Then _BeforeInsertItem.Value.OnNext(item)
        End Sub

        Private Sub AfterInsertItem(ByVal index As Integer, ByVal item As T)
            If _AfterInsertItem.IsValueCreated Then _AfterInsertItem.Value.OnNext(item)
        End Sub

        Private Sub BeforeRemoveItem(ByVal item As T)
            If _BeforeRemoveItem.IsValueCreated Then _BeforeRemoveItem.Value.OnNext(item)
        End Sub

        Private Sub AfterRemoveItem(ByVal item As T)
            If _AfterRemoveItem.IsValueCreated Then _AfterRemoveItem.Value.OnNext(item)
        End Sub

        ''' <summary>
        ''' Exposes the base OnPropertyChanged through IBindableObject, so Count, Item[] and IsEmpty
        ''' notifications reach PropertyChanged subscribers.
        ''' </summary>
        Private Sub RaisePropertyChangedWrapper(ByVal args As PropertyChangedEventArgs) _
            Implements IBindableObject.RaisePropertyChanged
            MyBase.OnPropertyChanged(args)
        End Sub

        ''' <summary>
        ''' Nested calls only raise when the outermost scope is disposed and the count returns to
        ''' zero. Only CollectionChanged is held back, so PropertyChanged events raised inside the
        ''' scope still go out at once.
        ''' </summary>
        Public Function SuppressChangeNotifications() As IDisposable
            Interlocked.Increment(_ResetNotificationCount)
            Return Disposable.Create(
                Sub()
                    If Interlocked.Decrement(_ResetNotificationCount) = 0 Then
                        OnCollectionChanged(
                            New NotifyCollectionChangedEventArgs(
                                NotifyCollectionChangedAction.Reset))
                        Me.RaisePropertyChanged("Item[]")
                        Me.RaisePropertyChanged("IsEmpty")
                    End If
                End Sub)
        End Function

        Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
            ' While suppressed, events are dropped rather than queued. The final Reset stands for
            ' all of them.
            If _ResetNotificationCount > 0 Then Return
            MyBase.OnCollectionChanged(e)
        End Sub

        Private Sub AddRange(ByVal collection As IEnumerable) _
            Implements IRangeList.AddRange
            ' The Cast runs lazily, so an element that is not a T throws partway through. The
            ' items before it stay inserted and no Reset is raised.
            Me.AddRange(collection.Cast(Of T)())
        End Sub

        Private Sub RemoveRange(ByVal collection As IEnumerable) _
            Implements IRangeList.RemoveRange
            Me.RemoveRange(collection.Cast(Of T)())
        End Sub

        Private Sub Replace(ByVal collection As IEnumerable) _
            Implements IRangeList.ReplaceAll
            Me.ReplaceAll(collection.Cast(Of T)())
        End Sub

        Private Sub InsertRange(ByVal index As Integer, ByVal collection As IEnumerable) _
            Implements IRangeList.InsertRange
            Me.InsertRange(index, collection.Cast(Of T)())
        End Sub

        Public ReadOnly Property IsEmpty As Boolean _
            Implements IRangeList.IsEmpty
            Get
                Return Me.Count = 0
            End Get
        End Property

        Public Sub AddRange(ByVal collection As IEnumerable(Of T)) _
            Implements IRangeList(Of T).AddRange
            Me.InsertRange(Count, collection)
        End Sub

        ''' <summary>
        ''' Each argument item removes the first equal occurrence, and items not found are skipped.
        ''' For example, removing [a, a, c] from [a, b, a] leaves [b], and both remove streams see a
        ''' twice.
        ''' </summary>
        Public Overridable Sub RemoveRange(ByVal collection As IEnumerable(Of T)) _
            Implements IRangeList(Of T).RemoveRange
            For Each item As T In collection
                If Items.Contains(item) Then
                    BeforeRemoveItem(item)
                    Items.Remove(item)
                    AfterRemoveItem(item)
                End If
            Next
            ' The Reset and property notifications are raised even when nothing was removed.
            OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
            Me.RaisePropertyChanged("Count")
            Me.RaisePropertyChanged("Item[]")
            Me.RaisePropertyChanged("IsEmpty")
        End Sub

        Public Overridable Sub ReplaceAll(ByVal collection As IEnumerable(Of T)) _
            Implements IRangeList(Of T).ReplaceAll
            ' Items.Clear bypasses ClearItems, so the hooks are run here by hand. No event is
            ' raised until AddRange's Reset, which is raised even when the new collection is
            ' empty.
            Dim existingItems As List(Of T) = Me.ToList()
            For Each item As T In existingItems
                BeforeRemoveItem(item)
            Next
            Items.Clear()
            For Each item As T In existingItems
                AfterRemoveItem(item)
            Next
            AddRange(collection)
        End Sub

        Public Overridable Sub InsertRange(ByVal index As Integer, _
                                           ByVal collection As IEnumerable(Of T)) _
            Implements IRangeList(Of T).InsertRange
            ' The collection is enumerated once, and index advances so the order is kept. For
            ' example, inserting [x, y] at 1 into [a, b] gives [a, x, y, b]. A bad index makes the
            ' inner list throw before any Reset is raised.
            For Each item As T In collection
                BeforeInsertItem(index, item)
                Items.Insert(index, item)
                AfterInsertItem(index, item)
                index += 1
            Next
            ' One Reset replaces an Add event per item, so views must rebuild from the whole list.
            OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
            Me.RaisePropertyChanged("Count")
            Me.RaisePropertyChanged("Item[]")
            Me.RaisePropertyChanged("IsEmpty")
        End Sub


        Public Overridable Sub Sort(ByVal index As Integer, ByVal count As Integer, _
                                    ByVal comparer As IComparer(Of T)) _
            Implements ISortableList(Of T).Sort
            Dim list As List(Of T) = Items.ToList()
            ' Only the range from index to index+count-1 of the copy is sorted. For example,
            ' Sort(1, 2, cmp) on [d, c, b, a] gives [d, b, c, a]. List.Sort is not stable, so
            ' equal items may change order.
            list.Sort(index, count, comparer)
            InternalReplace(list)
        End Sub

        Public Overridable Sub Sort(ByVal comparison As Comparison(Of T)) _
            Implements ISortableList(Of T).Sort
            Dim list As List(Of T) = Items.ToList()
            list.Sort(comparison)
            InternalReplace(list)
        End Sub

        Public Overridable Sub Sort(Optional ByVal sortComparer As IComparer(Of T) = Nothing) _
            Implements ISortableList(Of T).Sort
            Dim list As List(Of T) = Items.ToList()
            ' If T has no default ordering, the sort throws before InternalReplace runs, so the
            ' collection is left unchanged.
            list.Sort(If(sortComparer, Comparer(Of T).Default))
            InternalReplace(list)
        End Sub
    End Class
End Namespace
