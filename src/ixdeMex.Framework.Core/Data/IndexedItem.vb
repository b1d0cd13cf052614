' Pairs an item with its integer position; the default value holds the item's default and index 0.
Namespace Data
Public Structure IndexedItem(Of T)
    Private _Item As T
    Private _Index As Int32

    Public Sub New(item As T, index As Int32)
        _Item = item
        _Index = index
    End Sub

    Public ReadOnly Property Item As T
        Get
            Return _Item
        End Get
    End Property

    Public ReadOnly Property Index As Int32
        Get
            Return _Index
        End Get
    End Property
End Structure
End Namespace
