Imports System.Reactive
Imports DynamicData.Binding

Namespace MVVM

    ''' <summary>
    ''' represents a search box that loads its items with LoadCommand and offers those matching
    ''' SearchText
    ''' </summary>
    Public Interface IObservableAutoCompleteViewModel

        ''' <summary>
        ''' Read-only, so callers can run or observe the command but cannot replace it; as an
        ''' IObservableCommand it also reports each run's status.
        ''' </summary>
        ReadOnly Property LoadCommand As IObservableCommand

        Property Title As String

        Property Instructions As String

        Property DisplayPropertyName As String

        Property IsEnabled As Boolean

        Property Show As Boolean

        Property SearchText As String

        Property Limit As Integer

    End Interface

    Public Interface IObservableAutoCompleteViewModel(Of T)
        Inherits IObservableAutoCompleteViewModel

        ''' <summary>
        ''' All three collections are read-only references, so callers change their contents rather
        ''' than the instances, and bindings to them stay attached.
        ''' </summary>
        ReadOnly Property AllItems As ObservableCollectionExtended(Of T)

        ReadOnly Property FilteredItems As ObservableCollectionExtended(Of T)

        ReadOnly Property SelectedItems As ObservableCollectionExtended(Of T)

        ''' <summary>
        ''' The result carries only Unit, so subscribers learn when it fires but receive no data.
        ''' </summary>
        Function FilterReset() As IObservable(Of Unit)

    End Interface

End Namespace
