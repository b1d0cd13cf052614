' Auto-complete view models that load their items once after being enabled, then filter them by
' search text. The non-generic class owns the state flags and the load command: enabling triggers
' the command, which runs LoadInternalAsync and marks the model loaded. The generic class
' implements that load by letting a subclass fill AllItems through LoadAsync. It then binds a
' filtered view of AllItems into FilteredItems and recomputes it whenever FilterReset emits. The
' filter drops selected items and keeps items whose display text contains SearchText.
Imports System.Linq.Expressions
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Threading
Imports DynamicData
Imports DynamicData.Binding

Namespace MVVM

    Public MustInherit Class ObservableAutoCompleteViewModel
        Inherits ValidateViewModel
        Implements IObservableAutoCompleteViewModel

        Public ReadOnly Property LoadCommand As IObservableCommand Implements IObservableAutoCompleteViewModel.LoadCommand

        Private _Title As String
        Public Property Title As String Implements IObservableAutoCompleteViewModel.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                Me.SetValue(_Title, value, Nothing, NameOf(Title), False)
            End Set
        End Property

        Private _Instructions As String
        Public Property Instructions As String Implements IObservableAutoCompleteViewModel.Instructions
            Get
                Return _Instructions
            End Get
            Set(value As String)
                Me.SetValue(_Instructions, value, Nothing, NameOf(Instructions), False)
            End Set
        End Property

        Private _DisplayPropertyName As String
        Public Property DisplayPropertyName As String Implements IObservableAutoCompleteViewModel.DisplayPropertyName
            Get
                Return _DisplayPropertyName
            End Get
            Protected Set(value As String)
                Me.SetValue(_DisplayPropertyName, value, Nothing, NameOf(DisplayPropertyName), False)
            End Set
        End Property

        Private _IsEnabled As Boolean
        Public Property IsEnabled As Boolean Implements IObservableAutoCompleteViewModel.IsEnabled
            Get
                Return _IsEnabled
            End Get
            Set(value As Boolean)
                Me.SetValue(_IsEnabled, value, Nothing, NameOf(IsEnabled), False)
            End Set
        End Property

        Private _IsLoading As Boolean
        Public Property IsLoading As Boolean
            Get
                Return _IsLoading
            End Get
            Private Set(value As Boolean)
                Me.SetValue(_IsLoading, value, Nothing, NameOf(IsLoading), False)
            End Set
        End Property

        Private _IsLoaded As Boolean
        Public Property IsLoaded As Boolean
            Get
                Return _IsLoaded
            End Get
            Private Set(value As Boolean)
                Me.SetValue(_IsLoaded, value, Nothing, NameOf(IsLoaded), False)
            End Set
        End Property

        Private _Show As Boolean
        Public Property Show As Boolean Implements IObservableAutoCompleteViewModel.Show
            Get
                Return _Show
            End Get
            Set(value As Boolean)
                Me.SetValue(_Show, value, Nothing, NameOf(Show), False)
            End Set
        End Property

        Private _SearchText As String
        Public Property SearchText As String Implements IObservableAutoCompleteViewModel.SearchText
            Get
                Return _SearchText
            End Get
            Set(value As String)
                Me.SetValue(_SearchText, value, Nothing, NameOf(SearchText), False)
            End Set
        End Property

        Private _Limit As Integer
        Public Property Limit As Integer Implements IObservableAutoCompleteViewModel.Limit
            Get
                Return _Limit
            End Get
            Set(value As Integer)
                Me.SetValue(_Limit, value, Nothing, NameOf(Limit), False)
            End Set
        End Property

        Protected Sub New()
            ' IsLoaded is set only after LoadInternalAsync completes; if that throws, IsLoaded
            ' stays False and the command can run again.
            Dim load As Func(Of Task) = Async Function()
                                            Await LoadInternalAsync()
                                            IsLoaded = True
                                        End Function

            ' The command can execute only while enabled and not yet loaded, so a successful load
            ' happens once. Once IsLoaded is True, the command stays disabled even if IsEnabled is
            ' toggled. Publish with AutoConnect shares one underlying property subscription among
            ' all subscribers of the can-execute stream.
            _LoadCommand = ObservableCommand.Create(
                load.AsyncWithIsExecuting(Sub(x) IsLoading = x),
                Me.WhenChanged(Function(x) x.IsEnabled,
                               Function(x) x.IsLoaded,
                               Function(x, enabled, loaded) enabled AndAlso Not loaded) _
                .Publish _
                .AutoConnect).DisposeWith(Me)

            ' Each time IsEnabled becomes True, a load is attempted, as on the first change from
            ' False to True.
            Me.WhenValueChanged(Function(x) x.IsEnabled) _
                .Where(Function(x) x) _
                .Subscribe(Sub(__) LoadCommand.TryExecute(Nothing)) _
                .DisposeWith(Me)
        End Sub

        Protected MustOverride Function LoadInternalAsync() As Task

    End Class

    Public MustInherit Class ObservableAutoCompleteViewModel(Of T)
        Inherits ObservableAutoCompleteViewModel
        Implements IObservableAutoCompleteViewModel(Of T)

        Public ReadOnly Property AllItems As New DynamicData.Binding.ObservableCollectionExtended(Of T) Implements IObservableAutoCompleteViewModel(Of T).AllItems
        Public ReadOnly Property FilteredItems As New DynamicData.Binding.ObservableCollectionExtended(Of T) Implements IObservableAutoCompleteViewModel(Of T).FilteredItems
        Public ReadOnly Property SelectedItems As New DynamicData.Binding.ObservableCollectionExtended(Of T) Implements IObservableAutoCompleteViewModel(Of T).SelectedItems

        Private ReadOnly _LoadSubscriptions As CompositeDisposable
        Private ReadOnly _FilterProperty As Func(Of T, String)

        ''' <summary>
        ''' The expression supplies both the display property name and, compiled once, the text
        ''' getter used by the filter; a null expression throws ArgumentNullException.
        ''' </summary>
        Public Sub New(filterProperty As Expressions.Expression(Of Func(Of T, String)))
            If filterProperty Is Nothing Then Throw New ArgumentNullException(NameOf(filterProperty))

            DisplayPropertyName = Utilities.PropertyHelper.ExtractPropertyName(filterProperty, False)
            _FilterProperty = filterProperty.Compile

            _LoadSubscriptions = New CompositeDisposable().DisposeWith(Me)
        End Sub

        Protected NotOverridable Overrides Async Function LoadInternalAsync() As Task
            ' Clearing disposes every subscription from a previous load, including the
            ' FilteredItems binding. That binding's Finally then empties FilteredItems, so a
            ' reload starts clean.
            _LoadSubscriptions.Clear()

            Await LoadAsync(_LoadSubscriptions)

            'Overwrite filter
            Dim filterChanged = FilterReset() _
                .StartWithUnit _
                .Select(Function(__) New Func(Of T, Boolean)(AddressOf FilterItem))

            ' SynchronizationContext.Current is read when this line runs, after the await has
            ' resumed on the caller's context if one was captured, so FilteredItems changes are
            ' delivered on that context.
            AllItems _
                .ToObservableChangeSet _
                .Filter(filterChanged, ListFilterPolicy.ClearAndReplace) _
                .ObserveOn(SynchronizationContext.Current) _
                .Bind(FilteredItems) _
                .Finally(Sub() FilteredItems.Clear()) _
                .Subscribe _
                .DisposeWith(_LoadSubscriptions)
        End Function

        ''' <summary>
        ''' Called when all items are loaded, or when the list is empty
        ''' </summary>
        Protected MustOverride Function LoadAsync(subscriptions As CompositeDisposable) As Task

        Protected MustOverride Function FilterReset() As IObservable(Of Unit) Implements IObservableAutoCompleteViewModel(Of T).FilterReset

        ''' <summary>
        ''' The predicate reads SearchText and SelectedItems only when it runs, so changing either
        ''' does not refilter by itself and FilterReset has to emit. For example, an item just added
        ''' to SelectedItems stays in FilteredItems until a FilterReset emission re-runs the filter.
        ''' </summary>
        Protected Overridable Function FilterItem(item As T) As Boolean
            If SelectedItems.Contains(item) Then Return False 'Never show already selected items
            If Not DefaultTextFilter(_FilterProperty(item)) Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Matches a case-insensitive ordinal substring. An empty SearchText lets every item
        ''' through, even one with empty text; otherwise empty text fails. For example, SearchText
        ''' "ab" with text "xABy" gives IndexOf 1, so the item is kept, while text "xy" gives -1 and
        ''' is dropped.
        ''' </summary>
        Protected Function DefaultTextFilter(resultText As String) As Boolean
            If String.IsNullOrEmpty(SearchText) Then Return True
            If String.IsNullOrEmpty(resultText) Then Return False

            Return resultText.IndexOf(SearchText, StringComparison.OrdinalIgnoreCase) >= 0
        End Function
    End Class

End Namespace
