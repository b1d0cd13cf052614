Imports System.Linq.Expressions
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Imports DynamicData.Binding

Namespace MVVM
	''' <summary>
	''' Shows AllItems filtered by SearchText, leaves out items already in SelectedItems and can put
	''' a new entry built from the typed text at the top.
	''' </summary>
	Public MustInherit Class AutoCompleteViewModelBase(Of T)
		Inherits AutoCompleteViewModel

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
			If resetFilter IsNot Nothing Then
				' Reset only runs after a load. Clearing IsLoaded also clears AllItems, so the
				' next Show loads the results again.
				resetFilter.Where(Function() IsLoaded).
							Subscribe(Sub() Reset()).
							DisposeWith(Me)
			End If

			' A new AllItems always rebuilds AvailableItems. SearchText changes do so only once
			' loaded. Changes to SelectedItems alone never trigger this.
			Observable.Merge(Me.WhenPropertyChanged(Function(x) x.AllItems).
							ToUnit(),
						Me.WhenPropertyChanged(Function(x) x.SearchText).
							ToUnit().
							Where(Function() IsLoaded)).
				Select(Function() AllItems).
				Subscribe(Sub(x) AvailableItems = GetFilteredItems(x))
			' Results load on demand the first time Show turns true. Nothing starts when results
			' are already loaded or a load is running.
			Me.WhenPropertyValueChanged(Function(x) x.Show).
				Where(Function(x) x AndAlso Not IsLoaded AndAlso Not LoadResultsCommand.IsExecuting).
				Subscribe(Sub()
							LoadResultsCommand.TryExecuteAsync()
						  End Sub)
			' Unloading drops the cached items. Through the merge above, this also sets
			' AvailableItems to Nothing.
			Me.WhenPropertyChanged(Function(x) x.IsLoaded).
				Where(Function() Not IsLoaded).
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

		Public Property AllItems As IEnumerable(Of T)
			Get
				Return _AllItems
			End Get
			Protected Set(value As IEnumerable(Of T))
				Me.SetValue(_AllItems, value, Nothing, "AllItems", False)
			End Set
		End Property

		Public Property AvailableItems As IEnumerable(Of T)
			Get
				Return _AvailableItems
			End Get
			Private Set(value As IEnumerable(Of T))
				Me.SetValue(_AvailableItems, value, Nothing, "AvailableItems", False)
			End Set
		End Property

		Public ReadOnly Property SelectedItems As ObservableCollectionExtended(Of T)
			Get
				Return _SelectedItems
			End Get
		End Property

		Private Function GetFilteredItems(allItems As IEnumerable(Of T)) As IEnumerable(Of T)
			If allItems Is Nothing Then
				' Nothing here means "not loaded", which differs from an empty list.
				Return Nothing
			End If

			Dim filteredItems = allItems.Where(Function(x) Not SelectedItems.Contains(x) AndAlso
															_ResultsFilter(x, SearchText)).ToList()
			' A new entry is offered only for non-empty text and only when a factory is set. The
			' factory can return Nothing to offer none.
			If Not String.IsNullOrEmpty(SearchText) AndAlso _AddNewItemFactory IsNot Nothing Then
				Dim newItem = _AddNewItemFactory.Invoke(SearchText)
				' Equality comes from T's Equals and is checked against all items, not just the
				' filtered ones. For example, a selected item equal to the typed text still stops
				' the entry.
				If newItem IsNot Nothing AndAlso Not allItems.Where(Function(x) newItem.Equals(x)).Any() Then
					filteredItems.Insert(0, newItem)
				End If
			End If

			Return filteredItems
		End Function

	End Class

	''' <summary>
	''' Non-generic base that owns the load command and the loading, search and visibility state.
	''' </summary>
	Public MustInherit Class AutoCompleteViewModel
		Inherits DisposableViewModel

		Public Shared Function Create(
					resultsFactory As Func(Of Task(Of IEnumerable(Of String))),
					Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
					Optional resetFilter As IObservable(Of Unit) = Nothing,
					Optional addNewItemFactory As Func(Of String, String) = Nothing) As AutoCompleteViewModel(Of String)
			Return New AutoCompleteViewModel(Of String)(resultsFactory,
														Function(result, searchText) DefaultTextFilter(result, searchText),
														canExecuteSource,
														resetFilter,
														addNewItemFactory)
		End Function

		Public Shared Function Create(Of T)(
					resultsFactory As Func(Of Task(Of IEnumerable(Of T))),
					resultsFilter As Func(Of T, String),
					Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
					Optional resetFilter As IObservable(Of Unit) = Nothing,
					Optional addNewItemFactory As Func(Of String, T) = Nothing) As AutoCompleteViewModel(Of T)
			' Each item is turned into its text on every filter pass and then matched with
			' DefaultTextFilter.
			Return New AutoCompleteViewModel(Of T)(resultsFactory,
													Function(result, searchText) DefaultTextFilter(resultsFilter.Invoke(result), searchText),
													canExecuteSource,
													resetFilter,
													addNewItemFactory)
		End Function

		Public Shared Function Create(Of T)(
					resultsFactory As Func(Of Task(Of IEnumerable(Of T))),
					resultsFilter As Func(Of T, String, Boolean),
					Optional canExecuteSource As IObservable(Of Boolean) = Nothing,
					Optional resetFilter As IObservable(Of Unit) = Nothing,
					Optional addNewItemFactory As Func(Of String, T) = Nothing) As AutoCompleteViewModel(Of T)
			Return New AutoCompleteViewModel(Of T)(resultsFactory,
													resultsFilter,
													canExecuteSource,
													resetFilter,
													addNewItemFactory)
		End Function

		Private _LoadResultsCommand As IObservableCommand

		Public Sub New(canExecuteSource As IObservable(Of Boolean))
			If canExecuteSource Is Nothing Then
				' Without a source, loading is always allowed.
				canExecuteSource = Observable.Return(True)
			End If

			_LoadResultsCommand = Me.CreateCommand(AddressOf LoadResultsInternalAsync, canExecuteSource).
									DisposeWith(Me)

			' Mirror the command's state so views bind to this model only.
			LoadResultsCommand.WhenPropertyValueChanged(Function(x) x.IsEnabled).
				Subscribe(Sub(x) IsEnabled = x)
			LoadResultsCommand.WhenPropertyValueChanged(Function(x) x.IsExecuting).
								Subscribe(Sub(x) IsLoading = x)
		End Sub

		Public ReadOnly Property LoadResultsCommand As IObservableCommand
			Get
				Return _LoadResultsCommand
			End Get
		End Property

		Private _IsEnabled As Boolean

		Public Property IsEnabled As Boolean
			Get
				Return _IsEnabled
			End Get
			Set(value As Boolean)
				Me.SetValue(_IsEnabled, value, Nothing, "IsEnabled", False)
			End Set
		End Property

		Private _IsLoading As Boolean

		Public Property IsLoading As Boolean
			Get
				Return _IsLoading
			End Get
			Set(value As Boolean)
				Me.SetValue(_IsLoading, value, Nothing, "IsLoading", False)
			End Set
		End Property

		Private _IsLoaded As Boolean

		Public Property IsLoaded As Boolean
			Get
				Return _IsLoaded
			End Get
			Private Set(value As Boolean)
				Me.SetValue(_IsLoaded, value, Nothing, "IsLoaded", False)
			End Set
		End Property

		Private _Show As Boolean

		Public Property Show As Boolean
			Get
				Return _Show
			End Get
			Set(value As Boolean)
				Me.SetValue(_Show, value, Nothing, "Show", False)
			End Set
		End Property

		Private _SearchText As String

		Public Property SearchText As String
			Get
				Return _SearchText
			End Get
			Set(value As String)
				Me.SetValue(_SearchText, value, Nothing, "SearchText", False)
			End Set
		End Property

		Protected Sub Reset()
			IsLoaded = False
		End Sub

		Protected MustOverride Function LoadResultsAsync() As Task

		Protected Async Function LoadResultsInternalAsync() As Task
			Await LoadResultsAsync()
			' Set only after LoadResultsAsync finishes without throwing. After a failure IsLoaded
			' stays False, so the next Show tries again.
			IsLoaded = True
		End Function

		Public Shared Function DefaultTextFilter(resultText As String, searchText As String) As Boolean
			' Empty search text matches every result, even an empty one. Otherwise the match is a
			' case-insensitive substring, so "AB" matches "crab".
			If String.IsNullOrEmpty(searchText) Then
				Return True
			End If
			If String.IsNullOrEmpty(resultText) Then
				Return False
			End If

			Return resultText.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) >= 0
		End Function

	End Class
End Namespace
