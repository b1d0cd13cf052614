Imports DynamicData.Binding

Namespace MVVM
''' <summary>
''' Page that hosts a changeable set of children, one of which is selected.
''' </summary>
Public Interface IChildHostPageViewModel(Of T) : Inherits IPage

    ''' <summary>
    ''' Holds the collection of child contents attached to this host page.
    ''' </summary>
    ReadOnly Property Children As ObservableCollectionExtended(Of T)

    ''' <summary>
    ''' Gets or sets the selected child.
    ''' </summary>
    Property SelectedChild As T

End Interface
End Namespace
