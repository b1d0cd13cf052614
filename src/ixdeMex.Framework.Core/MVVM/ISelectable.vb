' Pairs a selectable item with the source it reports selection changes to.
Namespace MVVM
Public Interface ISelectable
    Property Source As ISelectionSource
    Property IsSelected As Boolean
End Interface

Public Interface ISelectionSource
    Sub UpdateSelection(item As Object, isSelected As Boolean)
End Interface
End Namespace
