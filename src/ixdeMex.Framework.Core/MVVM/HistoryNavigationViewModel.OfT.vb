' Keeps a browser-like stack of items of type T. History is the backward stack, a separate forward
' list holds items stepped back from, and Items is the displayed list, which may also hold Root.
' ViewItem is the main entry: it drops forward history, then clears back to Root, trims History
' down to an item it already holds, or pushes a new item. Items dropped for good are announced on
' WhenItemRemoved. Back only moves an item to the forward list without announcing it.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM

   Partial Public Class HistoryNavigationViewModel(Of T As Class)
      Inherits HistoryNavigationViewModel
      Implements IHistoryNavigation(Of T)

      ''' <summary>
      ''' An event which fires when an item is removed from the history
      ''' </summary>
      Public ReadOnly Property WhenItemRemoved As IObservable(Of T) Implements IHistoryNavigation(Of T).WhenItemRemoved
         Get
            Return _WhenItemRemovedSubject.AsObservable()
         End Get
      End Property

      Public Property Root As T Implements IHistoryNavigation(Of T).Root
         Get
            Return _Root
         End Get
         Set(value As T)
            Me.SetValue(_Root, value, Nothing, "Root", False)
         End Set
      End Property

      Public Property Current As T Implements IHistoryNavigation(Of T).Current
         Get
            Return _Current
         End Get
         Private Set(value As T)
            Me.SetValue(_Current, value, Nothing, "Current", False)
         End Set
      End Property

      ''' <summary>
      ''' Gets the items, which should be displayed if listet
      ''' </summary>
      Public ReadOnly Property Items As ReadOnlyObservableCollection(Of T) Implements IHistoryNavigation(Of T).Items

      ''' <summary>
      ''' Gets the LIFO backward history
      ''' </summary>
      Public ReadOnly Property History As ReadOnlyObservableCollection(Of T) Implements IHistoryNavigation(Of T).History

      Public Property HistorySelectedItem As T
         Get
            Return _HistorySelectedItem
         End Get
         Set(value As T)
            Me.SetValue(_HistorySelectedItem, value, Nothing, "HistorySelectedItem", False)
         End Set
      End Property

      ''' <summary>
      ''' Moves the newest history entry to the forward list and hides it from Items. It is not
      ''' announced as removed, so Forward can restore the same instance. Example: calling Back
      ''' twice on [A,B,C] leaves history [A] and forward [C,B].
      ''' </summary>
      Protected Overrides Sub Back()
         If _HistoryInternal.Count = 0 Then Exit Sub

         Dim lastItem As T = _HistoryInternal.Last
         _ForwardHistory.Add(lastItem)
         _HistoryInternal.Remove(lastItem)
         _ItemsInternal.Remove(lastItem)
         onNavigated(HistoryNavigationType.Back)
      End Sub

      ''' <summary>
      ''' Reverses Back by taking the last forward entry. With history [A] and forward [C,B], it
      ''' restores B and leaves forward [C].
      ''' </summary>
      Protected Overrides Sub Forward()
         If _ForwardHistory.Count = 0 Then Exit Sub

         Dim lastItem As T = _ForwardHistory.Last
         _ForwardHistory.Remove(lastItem)
         _HistoryInternal.Add(lastItem)
         _ItemsInternal.Add(lastItem)
         onNavigated(HistoryNavigationType.Forward)
      End Sub

      Protected Overrides Sub ViewHistory()
         ViewItem(HistorySelectedItem)
      End Sub

      ''' <summary>
      ''' 1. Clears forward History
      ''' 2. Clear history, collect list of items
      ''' 3. Clear items, but root item (there is a reference)
      ''' 4. Call RemoveItem on all removed items
      ''' 5. Re-add the root item if needed and set Current to Root
      ''' </summary>
      Public Sub Reset() Implements IHistoryNavigation(Of T).Reset
         ClearForwardHistory()
         ClearHistory()
         ' ClearHistory keeps Root in Items only if it was already there; this line adds it when
         ' it was not.
         If Root IsNot Nothing AndAlso Not _ItemsInternal.Contains(Root) Then _ItemsInternal.Add(Root)
         Current = Root
      End Sub

      Private Sub ClearForwardHistory()
         ' The list is copied and cleared before announcing, so listeners on WhenItemRemoved
         ' already see it empty and the loop runs over the copy.
         Dim tmp As List(Of T) = _ForwardHistory.ToList
         _ForwardHistory.Clear()
         For Each item As T In tmp
            RemoveItem(item)
         Next
      End Sub

      Private Sub ClearHistory()
         Dim tmp As List(Of T) = _HistoryInternal.ToList
         _HistoryInternal.Clear()

         ' Walks backwards so that RemoveAt does not shift indices still to be visited. Root is
         ' matched by reference and kept.
         For i As Integer = _ItemsInternal.Count - 1 To 0 Step -1
            If _ItemsInternal(i) IsNot Root Then _ItemsInternal.RemoveAt(i)
         Next

         For Each item As T In tmp
            RemoveItem(item)
         Next
      End Sub

      Private Sub AddHistory(item As T)
         ' An item may implement both the generic and the non-generic interface, and each one
         ' receives this history.
         If TypeOf item Is IHasHistoryNavigation(Of T) Then DirectCast(item, IHasHistoryNavigation(Of T)).History = Me
         If TypeOf item Is IHasHistoryNavigation Then DirectCast(item, IHasHistoryNavigation).History = Me
      End Sub

      Private Sub AddItem(item As T)
         AddHistory(item)
         _HistoryInternal.Add(item)
         _ItemsInternal.Add(item)
         onNavigated(HistoryNavigationType.NewItem)
      End Sub

      ''' <summary>
      ''' Only announces the item. Callers take it out of the lists first.
      ''' </summary>
      Private Sub RemoveItem(item As T)
         _WhenItemRemovedSubject.OnNext(item)
      End Sub

      Public Sub ViewItem(item As T) Implements IHistoryNavigation(Of T).ViewItem
         ' Uses Object.Equals, so Nothing against Nothing, or an item equal to Current, counts as
         ' already shown.
         If Object.Equals(item, Current) Then Exit Sub

         ' Every real navigation drops forward history, as a browser does after following a new
         ' link.
         ClearForwardHistory()

         If item Is Nothing OrElse item Is Root Then
            ClearHistory()
            onNavigated(HistoryNavigationType.Root)
            Exit Sub
         End If

         ' Example: with history [A,B,C,D], ViewItem(B) finds index 1, then removes and announces
         ' D and then C, leaving [A,B].
         Dim index As Integer = _HistoryInternal.IndexOf(item)
         If index >= 0 Then
            '' Remove all following items
            For i As Integer = _HistoryInternal.Count - 1 To index + 1 Step -1
               Dim itemToRemove As T = _HistoryInternal(i)
               _HistoryInternal.RemoveAt(i)
               _ItemsInternal.Remove(itemToRemove)
               RemoveItem(itemToRemove)
            Next
            onNavigated(HistoryNavigationType.HistoryItem)
         Else
            AddItem(item)
         End If
      End Sub

   End Class
End Namespace
