' Implements back/forward navigation over items of type T, with a root that is shown when history
' is empty. Three collections share the state: the history list (newest entry last), the forward
' list, and Items, which holds the root followed by the current history entries. Commands and
' ViewItem change only these collections; Current is recomputed by a subscription whenever history
' changes. WhenNavigated reports the kind of each move, and WhenItemRemoved reports entries
' dropped from history or the forward list. Navigation requests raised by any INavigate item in
' Items are forwarded to Navigation.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.RX.ViewModel
Imports DynamicData
Imports DynamicData.Binding
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports System.Reactive.Subjects

Namespace MVVM
Public Class HistoryNavigationViewModel(Of T As Class)
	Inherits NavigationViewModel
	Implements IHistoryNavigation(Of T)

	Public ReadOnly Property BackCommand As IObservableCommand = ParamlessCommand(AddressOf Back) Implements IHistoryNavigation(Of T).BackCommand
	Public ReadOnly Property ForwardCommand As IObservableCommand = ParamlessCommand(AddressOf Forward) Implements IHistoryNavigation(Of T).ForwardCommand
	''' <summary>
	''' Navigates to the entry selected in history; with no selection this passes Nothing, which
	''' returns to the root.
	''' </summary>
	Public ReadOnly Property ViewHistoryCommand As IObservableCommand = ParamlessCommand(Sub() ViewItem(HistorySelectedItem)) Implements IHistoryNavigation(Of T).ViewHistoryCommand

	Private ReadOnly _WhenNavigatedSubject As New Subject(Of HistoryNavigationType)
	Public ReadOnly Property WhenNavigated As IObservable(Of HistoryNavigationType) Implements IHistoryNavigation(Of T).WhenNavigated
		Get
			Return _WhenNavigatedSubject.AsObservable()
		End Get
	End Property
	Private ReadOnly _WhenItemRemovedSubject As New Subject(Of T)
	Public ReadOnly Property WhenItemRemoved As IObservable(Of T)
		Get
			Return _WhenItemRemovedSubject.AsObservable()
		End Get
	End Property

	Private _Root As T
	Public Property Root As T Implements IHistoryNavigation(Of T).Root
		Get
			Return _Root
		End Get
		Set(value As T)
			SetValue(_Root, value)
		End Set
	End Property

	Private _Current As T
	Public Property Current As T Implements IHistoryNavigation(Of T).Current
		Get
			Return _Current
		End Get
		Private Set(value As T)
			SetValue(_Current, value)
		End Set
	End Property

	''' <summary>
	''' Moves the newest history entry to the end of the forward list, so Forward undoes Backs in
	''' reverse order: with history A, B, C, two Backs leave history A and forward list C, B, and
	''' one Forward restores B. Removing the last entry empties history, which makes Current fall
	''' back to Root.
	''' </summary>
	Private Sub Back()
		If _HistoryInternal.Count = 0 Then Exit Sub
		Dim last = _HistoryInternal.Last
		_ForwardHistory.Add(last)
		_HistoryInternal.Remove(last)
		_ItemsInternal.Remove(last)
		_WhenNavigatedSubject.OnNext(HistoryNavigationType.Back)
	End Sub

	Private Sub Forward()
		If _ForwardHistory.Count = 0 Then Exit Sub
		Dim last = _ForwardHistory.Last
		_ForwardHistory.Remove(last)
		_HistoryInternal.Add(last)
		_ItemsInternal.Add(last)
		_WhenNavigatedSubject.OnNext(HistoryNavigationType.Forward)
	End Sub

	Public Sub ViewItem(item As T) Implements IHistoryNavigation(Of T).ViewItem
		' Viewing the entry that is already current changes nothing, and the forward list is kept.
		If Equals(item, Current) Then Exit Sub
		' Any other navigation discards the forward list and reports each of its entries as
		' removed.
		ClearForwardHistory()
		If item Is Nothing Then
			ClearHistory()
			_WhenNavigatedSubject.OnNext(HistoryNavigationType.Root)
			Exit Sub
		End If
		Dim existing = _HistoryInternal.IndexOf(item)
		If existing >= 0 Then
			' Removes from the end down to, but not including, the chosen entry. With history A, B, C,
			' ViewItem(B) leaves A, B, so Current becomes B, and C is reported removed.
			For i = _HistoryInternal.Count - 1 To existing + 1 Step -1
				Dim fromHistory = _HistoryInternal(i)
				_HistoryInternal.RemoveAt(i)
				_ItemsInternal.Remove(fromHistory)
				RemoveItem(fromHistory)
			Next
			_WhenNavigatedSubject.OnNext(HistoryNavigationType.HistoryItem)
		Else
			' An item not already in history is appended, so Current becomes that item.
			_HistoryInternal.Add(item)
			_ItemsInternal.Add(item)
			_WhenNavigatedSubject.OnNext(HistoryNavigationType.NewItem)
		End If
	End Sub

	Public Sub New(Optional root As T = Nothing)

		' These subscriptions are made before Root is assigned at the end of the constructor, so
		' that assignment can trigger Reset.
		Me.WhenAnyPropertyChanged(Function(x) x.Root).Subscribe(Sub() Reset())
		' Current is never set by the navigation methods themselves; each history change sets it
		' to the newest entry, or to Root when history is empty.
		_HistoryInternal.WhenCollectionChanged.Select(Function(x) If(_HistoryInternal.Count > 0, _HistoryInternal.Last(), Root)).Subscribe(Sub(x) Current = x)

		' Each change to Items builds one merged stream of the navigation requests from its
		' INavigate members. Switch drops the previous merge, so only items still in Items are
		' forwarded.
		Items.WhenCollectionChanged.Select(Function(x) Items.OfType(Of INavigate)().Select(Function(nav) nav.WhenNavigateRequested).Merge()).Switch().Subscribe(Sub(x) Navigation.Navigate(x))
		Me.Root = root
	End Sub

	Private Sub Reset()
		ClearForwardHistory()
		ClearHistory()
		' Items begins with the root, when one is set, and history entries are appended after it.
		If Root IsNot Nothing Then _ItemsInternal.Add(Root)
		Current = Root
	End Sub

	''' <summary>
	''' Merges all INavigate from history and current entry
	''' </summary>
	Public ReadOnly Property Items As ReadOnlyObservableCollection(Of T)
		Get
			Return _Items
		End Get
	End Property
	Private ReadOnly _ItemsInternal As New BindableCollection(Of T)
	Private ReadOnly _Items As New ReadOnlyObservableCollection(Of T)(_ItemsInternal)

	Private ReadOnly _HistoryInternal As New BindableCollection(Of T)
	Private ReadOnly _ForwardHistory As New BindableCollection(Of T)

	''' <summary>
	''' when setting the root then History and ForwardHistory are cleared
	''' </summary>
	Private ReadOnly _History As New ReadOnlyObservableCollection(Of T)(_HistoryInternal)

	''' <summary>
	''' when setting the root then History and ForwardHistory are cleared
	''' </summary>
	Public ReadOnly Property History As ReadOnlyObservableCollection(Of T)
		Get
			Return _History
		End Get
	End Property

	Private Sub ClearForwardHistory()
		' The list is copied first so that removal notifications go out after the forward list is
		' already empty.
		Dim del = _ForwardHistory.ToList()
		_ForwardHistory.Clear()
		For Each item In del
			RemoveItem(item)
		Next
	End Sub

	Private Sub ClearHistory()
		Dim del = _HistoryInternal.ToList()
		_HistoryInternal.Clear()
		' Only the item that is Root by reference is kept. After Root changes, the previous root
		' is therefore dropped from Items by Reset, and no removal is reported for it.
		For i = _ItemsInternal.Count - 1 To 0 Step -1
			If _ItemsInternal(i) IsNot Root Then _ItemsInternal.RemoveAt(i)
		Next
		For Each item In del
			RemoveItem(item)
		Next
	End Sub


	Private Sub RemoveItem(item As T)
		_WhenItemRemovedSubject.OnNext(item)
	End Sub

	Private _HistorySelectedItem As T
	Public Property HistorySelectedItem As T
		Get
			Return _HistorySelectedItem
		End Get
		Set(value As T)
			SetValue(_HistorySelectedItem, value)
		End Set
	End Property

End Class
End Namespace
