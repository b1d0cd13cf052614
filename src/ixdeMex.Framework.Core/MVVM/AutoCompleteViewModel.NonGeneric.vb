' Provides the non-generic base for an autocomplete view model: a load command whose enabled and
' executing state are copied into bindable properties, a set of display properties, and a default
' case-insensitive text filter. The shared Create overloads build the generic
' AutoCompleteViewModel(Of T) and choose which filter predicate it receives. Running
' LoadResultsCommand calls the subclass's LoadResultsAsync and sets IsLoaded once that call
' completes. Reset clears IsLoaded so that a later load can set it again.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Namespace MVVM
    Public MustInherit Class AutoCompleteViewModel
        Inherits MVVM.DisposableViewModel
        Implements IAutoCompleteViewModel

        ''' <summary>
        ''' String items are matched directly against the search text with DefaultTextFilter, so no
        ''' selector is needed.
        ''' </summary>
        Public Shared Function Create(resultsFactory As Func(Of Task(Of IEnumerable(Of String))), Optional canExecuteSource As IObservable(Of Boolean) = Nothing, Optional resetFilter As IObservable(Of Global.System.Reactive.Unit) = Nothing, Optional addNewItemFactory As Func(Of String, String) = Nothing) As AutoCompleteViewModel(Of String)
            Return New AutoCompleteViewModel(Of String)(resultsFactory, Function(result, searchText) DefaultTextFilter(result, searchText), canExecuteSource, resetFilter, addNewItemFactory)
        End Function

        ''' <summary>
        ''' The selector turns each item into the text that DefaultTextFilter checks; for example, a
        ''' selector returning a name lets "ann" match an item named "Joanne".
        ''' </summary>
        Public Shared Function Create(Of T)(resultsFactory As Func(Of Task(Of IEnumerable(Of T))), resultsFilter As Func(Of T, String), Optional canExecuteSource As IObservable(Of Boolean) = Nothing, Optional resetFilter As IObservable(Of Global.System.Reactive.Unit) = Nothing, Optional addNewItemFactory As Func(Of String, T) = Nothing) As AutoCompleteViewModel(Of T)
            Return New AutoCompleteViewModel(Of T)(resultsFactory, Function(result, searchText) DefaultTextFilter(resultsFilter(result), searchText), canExecuteSource, resetFilter, addNewItemFactory)
        End Function

        ''' <summary>
        ''' The caller's predicate receives the item and the search text and is passed through
        ''' unchanged, so DefaultTextFilter is not used.
        ''' </summary>
        Public Shared Function Create(Of T)(resultsFactory As Func(Of Task(Of IEnumerable(Of T))), resultsFilter As Func(Of T, String, Boolean), Optional canExecuteSource As IObservable(Of Boolean) = Nothing, Optional resetFilter As IObservable(Of Global.System.Reactive.Unit) = Nothing, Optional addNewItemFactory As Func(Of String, T) = Nothing) As AutoCompleteViewModel(Of T)
            Return New AutoCompleteViewModel(Of T)(resultsFactory, resultsFilter, canExecuteSource, resetFilter, addNewItemFactory)
        End Function

        ''' <summary>
        ''' The command must exist before the mirroring subscriptions below attach to it.
        ''' </summary>
        Public Sub New(canExecuteSource As IObservable(Of Boolean))
            ' With no source, the command can always execute, because Observable.Return(True)
            ' emits a single True.
            If canExecuteSource Is Nothing Then canExecuteSource = Observable.Return(True)

            ' The command runs LoadResultsInternalAsync rather than LoadResultsAsync, so IsLoaded
            ' is set after each load that completes. DisposeWith ties the command's lifetime to
            ' this view model.
            _LoadResultsCommand = Me.CreateCommand(AddressOf LoadResultsInternalAsync, canExecuteSource).DisposeWith(Me)
            ' mirror command can execute
            LoadResultsCommand.WhenPropertyValueChanged(Function(x) x.IsEnabled).Subscribe(Sub(x) IsEnabled = x).DisposeWith(Me)
            ' mirror command is executing
            LoadResultsCommand.WhenPropertyValueChanged(Function(x) x.IsExecuting).Subscribe(Sub(x) IsLoading = x).DisposeWith(Me)
        End Sub

        Public ReadOnly Property LoadResultsCommand As IObservableCommand Implements IAutoCompleteViewModel.LoadResultsCommand

        ''' <summary>
        ''' Implemented by the subclass to fetch results; it is reached only through
        ''' LoadResultsCommand via LoadResultsInternalAsync.
        ''' </summary>
        Protected MustOverride Function LoadResultsAsync() As Task

        Private _Title As String
        Public Property Title As String Implements IAutoCompleteViewModel.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                Me.SetValue(_Title, value, Nothing, "Title", False)
            End Set
        End Property

        Private _Instructions As String
        Public Property Instructions As String Implements IAutoCompleteViewModel.Instructions
            Get
                Return _Instructions
            End Get
            Set(value As String)
                Me.SetValue(_Instructions, value, Nothing, "Instructions", False)
            End Set
        End Property

        Private _IsEnabled As Boolean
        ''' <summary>
        ''' Has a public setter, but the value is overwritten each time the command's IsEnabled
        ''' changes, so a value set here lasts only until the next change.
        ''' </summary>
        Public Property IsEnabled As Boolean Implements IAutoCompleteViewModel.IsEnabled
            Get
                Return _IsEnabled
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsEnabled, value, Nothing, "IsEnabled", False)
            End Set
        End Property

        Private _IsLoading As Boolean
        ''' <summary>
        ''' Set only by the subscription on the command's IsExecuting.
        ''' </summary>
        Public Property IsLoading As Boolean Implements IAutoCompleteViewModel.IsLoading
            Get
                Return _IsLoading
            End Get
            Private Set(value As Boolean)
                Me.SetValue(_IsLoading, value, Nothing, "IsLoading", False)
            End Set
        End Property

        Private _IsLoaded As Boolean
        Public Property IsLoaded As Boolean Implements IAutoCompleteViewModel.IsLoaded
            Get
                Return _IsLoaded
            End Get
            Private Set(value As Boolean)
                Me.SetValue(_IsLoaded, value, Nothing, "IsLoaded", False)
            End Set
        End Property

        Private _Show As Boolean
        Public Property Show As Boolean Implements IAutoCompleteViewModel.Show
            Get
                Return _Show
            End Get
            Set(value As Boolean)
                Me.SetValue(_Show, value, Nothing, "Show", False)
            End Set
        End Property

        Private _SearchText As String
        Public Property SearchText As String Implements IAutoCompleteViewModel.SearchText
            Get
                Return _SearchText
            End Get
            Set(value As String)
                Me.SetValue(_SearchText, value, Nothing, "SearchText", False)
            End Set
        End Property

        Private _DisplayPropertyName As String
        Public Property DisplayPropertyName As String Implements IAutoCompleteViewModel.DisplayPropertyName
            Get
                Return _DisplayPropertyName
            End Get
            Protected Set(value As String)
                Me.SetValue(_DisplayPropertyName, value, Nothing, "DisplayPropertyName", False)
            End Set
        End Property

        ''' <summary>
        ''' Starts at Integer.MaxValue, the largest Integer, so no smaller cap applies until a
        ''' caller sets one.
        ''' </summary>
        Private _Limit As Integer = Integer.MaxValue
        Public Property Limit As Integer Implements IAutoCompleteViewModel.Limit
            Get
                Return _Limit
            End Get
            Set(value As Integer)
                Me.SetValue(_Limit, value, Nothing, "Limit", False)
            End Set
        End Property

        ''' <summary>
        ''' IsLoaded is set only after LoadResultsAsync completes. If that call throws, the
        ''' exception propagates before the assignment and IsLoaded keeps its previous value.
        ''' </summary>
        Protected Async Function LoadResultsInternalAsync() As Task
            Await LoadResultsAsync()

            IsLoaded = True
        End Function

        ''' <summary>
        ''' Only clears IsLoaded and does not start a load; the next LoadResultsCommand execution
        ''' sets IsLoaded to True again.
        ''' </summary>
        Protected Sub Reset()
            IsLoaded = False
        End Sub

        ''' <summary>
        ''' Matches when searchText occurs anywhere in resultText, ignoring case with an ordinal
        ''' comparison. For example, ("Apple", "PP") gives IndexOf 1, so the result is True;
        ''' ("Apple", "pear") gives -1, so the result is False.
        ''' </summary>
        Public Shared Function DefaultTextFilter(resultText As String, searchText As String) As Boolean
            ' An empty or Nothing search matches every item, including items that have no text.
            If String.IsNullOrEmpty(searchText) Then Return True
            ' Checked after the search test, so an item with no text is filtered out only when
            ' there is something to search for.
            If String.IsNullOrEmpty(resultText) Then Return False
            Return resultText.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) >= 0
        End Function

    End Class
End Namespace
