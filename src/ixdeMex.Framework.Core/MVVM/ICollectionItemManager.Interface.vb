Namespace MVVM

    ''' <summary>
    ''' represents a manager for collection items
    ''' </summary>
    Public Interface ICollectionItemManager

        ''' <summary>
        ''' defines if an item can be added to the collection
        ''' </summary>
        ''' <param name="sourceItem">item</param>
        ''' <returns></returns>
        Function CanAddItem(sourceItem As Object) As Boolean

        ''' <summary>
        ''' adds a new item to the collection
        ''' </summary>
        ''' <param name="index">index</param>
        ''' <param name="sourceItem">source item</param>
        ''' <returns>actual item</returns>
        Function AddItem(index As Integer, sourceItem As Object) As Object

        ''' <summary>
        ''' moves an item within the collection
        ''' </summary>
        ''' <param name="fromIndex">index to move from</param>
        ''' <param name="toIndex">index to move to</param>
        Sub MoveItem(fromIndex As Integer, toIndex As Integer)

        ''' <summary>
        ''' removes an item
        ''' </summary>
        ''' <param name="index">index</param>
        Sub RemoveItem(index As Integer)

    End Interface

End Namespace
