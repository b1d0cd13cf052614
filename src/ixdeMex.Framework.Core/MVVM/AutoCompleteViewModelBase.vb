' Keeps an autocomplete candidate list in step with the data and the user's typing. AllItems flows
' through GetFilteredItems into AvailableItems whenever AllItems changes, or when SearchText
' changes while IsLoaded is true. Setting Show to True before loading runs LoadResultsCommand.
' IsLoaded turning false clears AllItems, which empties AvailableItems through the same pipeline.
' SelectedItems is shared state that removes chosen items from the candidates.
Imports System.Linq.Expressions
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Imports DynamicData.Binding

Namespace MVVM
	Public MustInherit Class AutoCompleteViewModelBase(Of T)
		Inherits AutoCompleteViewModel
		Implements IAutoCompleteViewModel(Of T)

		''' <summary>
		''' Decides whether an item matches the current SearchText; it is required, so the
		''' constructor throws when it is Nothing.
		''' </summary>
		Private ReadOnly _ResultsFilter As Func(Of T, String, Boolean)
		Private _AddNewItemFactory As Func(Of String, T)
		Private _AllItems As IEnumerable(Of T)
		Private _AvailableItems As IEnumerable(Of T)
		Private _SelectedItems As New ObservableCollectionExtended(Of T)

		Public Sub New(resultsFilter As Func(Of T, String, Boolean),
						canExecuteSource As IObservable(Of Boolean),
						resetFilter As IObservable(Of Unit))
			MyBase.New(canExecuteSource)

			If resultsFilter Is Nothing Then
				Throw New ArgumentNullException("resultsFilter")
			End If
			_ResultsFilter = resultsFilter
			' The reset stream is optional and is acted on only after loading; its subscription is
			' tied to this object's disposal.
			If resetFilter IsNot Nothing Then
				resetFilter.Where(Function(x) IsLoaded).
							Subscribe(Sub() Reset()).
							DisposeWith(Me)
			End If

			' AllItems changes always refilter, but typing before the items are loaded is ignored
			' until AllItems arrives.
			Observable.Merge(Me.WhenPropertyChanged(Function(x) x.AllItems).
							ToUnit(),
						Me.WhenPropertyChanged(Function(x) x.SearchText).
							ToUnit().
							Where(Function(x) IsLoaded)).
				Select(Function(x) AllItems).
				Subscribe(Sub(x) AvailableItems = GetFilteredItems(x))
			' Loading starts only when the list is shown, nothing is loaded yet, and no load is
			' already running, so repeated Show toggles do not start overlapping loads.
			Me.WhenPropertyValueChanged(Function(x) x.Show).
				Where(Function(x) x AndAlso Not IsLoaded AndAlso Not LoadResultsCommand.IsExecuting).
				Subscribe(Sub()
							LoadResultsCommand.TryExecuteAsync()
						  End Sub)
			' Dropping AllItems to Nothing also sets AvailableItems to Nothing, because
			' GetFilteredItems returns Nothing for a Nothing source.
			Me.WhenPropertyChanged(Function(x) x.IsLoaded).
				Where(Function(x) Not IsLoaded).
				Subscribe(Sub() AllItems = Nothing)
		End Sub

		Protected Property AddNewItemFactory As Func(Of String, T)
			Get
				Return _AddNewItemFactory
			End Get
			Set(value As Func(Of String, T))
				_AddNewItemFactory = value
			End Set
		End Property

		Public Property AllItems As IEnumerable(Of T) Implements IAutoCompleteViewModel(Of T).AllItems
			Get
				Return _AllItems
			End Get
			Protected Set(value As IEnumerable(Of T))
				Me.SetValue(_AllItems, value, Nothing, "AllItems", False)
			End Set
		End Property

		Public Property AvailableItems As IEnumerable(Of T) Implements IAutoCompleteViewModel(Of T).AvailableItems
			Get
				Return _AvailableItems
			End Get
			Private Set(value As IEnumerable(Of T))
				Me.SetValue(_AvailableItems, value, Nothing, "AvailableItems", False)
			End Set
		End Property

		Public ReadOnly Property SelectedItems As ObservableCollectionExtended(Of T) Implements IAutoCompleteViewModel(Of T).SelectedItems
			Get
				Return _SelectedItems
			End Get
		End Property

		Private Function GetFilteredItems(allItems As IEnumerable(Of T)) As IEnumerable(Of T)
			If allItems Is Nothing Then
				Return Nothing
			End If

			' Example: AllItems {apple, apricot, banana}, SelectedItems {apple}, a StartsWith
			' filter and SearchText "ap" give {apricot}; a factory that makes "ap" adds it in
			' front, giving {ap, apricot}.
			Dim filteredItems = allItems.Where(Function(x) Not SelectedItems.Contains(x) AndAlso
															_ResultsFilter(x, SearchText)).ToList()
			If Not String.IsNullOrEmpty(SearchText) AndAlso _AddNewItemFactory IsNot Nothing Then
				Dim newItem = _AddNewItemFactory.Invoke(SearchText)
				' The duplicate check uses newItem.Equals against all items, not only the filtered
				' ones, so typed text that matches an existing item never adds a second entry.
				If newItem IsNot Nothing AndAlso Not allItems.Where(Function(x) newItem.Equals(x)).Any() Then
					filteredItems.Insert(0, newItem)
				End If
			End If

			Return filteredItems
		End Function

	End Class
End Namespace
