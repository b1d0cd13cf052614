Imports DynamicData.Binding

Namespace MVVM
''' <summary>
''' Non-generic part of the auto complete contract, usable without knowing the item type. Instances
''' are disposable, so owners must dispose them.
''' </summary>
Public Interface IAutoCompleteViewModel : Inherits INotifier, System.IDisposable

    ''' <summary>
    ''' Gets or sets the auto complete view title.
    ''' </summary>
    Property Title As String

    ''' <summary>
    ''' Gets or sets the instruction text.
    ''' </summary>
    Property Instructions As String

    ''' <summary>
    ''' Gets or sets a value indicating whether this instance is enabled.
    ''' </summary>
    Property IsEnabled As Boolean

    ''' <summary>
    ''' Gets a value indicating whether this instance is loading.
    ''' </summary>
    ReadOnly Property IsLoading As Boolean

    ''' <summary>
    ''' Gets a value indicating whether this instance is loaded.
    ''' </summary>
    ReadOnly Property IsLoaded As Boolean

    ''' <summary>
    ''' Gets or sets a value indicating whether the suggestion list is shown.
    ''' </summary>
    Property Show As Boolean

    ''' <summary>
    ''' Gets or sets the search text.
    ''' </summary>
    Property SearchText As String

    ''' <summary>
    ''' Gets or sets the suggested item limit.
    ''' </summary>
    Property Limit As Integer

    ReadOnly Property LoadResultsCommand As IObservableCommand

    Property DisplayPropertyName As String

End Interface


''' <summary>
''' Defines a generic auto complete view model.
''' </summary>
Public Interface IAutoCompleteViewModel(Of T) : Inherits IAutoCompleteViewModel

    ''' <summary>
    ''' Selected items form an observable collection, so views can react as items are added or
    ''' removed.
    ''' </summary>
    ReadOnly Property SelectedItems As ObservableCollectionExtended(Of T)

    ReadOnly Property AllItems As IEnumerable(Of T)

    ReadOnly Property AvailableItems As IEnumerable(Of T)

End Interface
End Namespace
