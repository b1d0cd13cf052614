Imports System
Imports System.Collections.Generic

Namespace Collections

    ''' <summary>
    ''' represents a generic list that allows adding, inserting, 
    ''' removing and replacing a range of items.
    ''' </summary>
    Public Interface IRangeList(Of T)
        Inherits IList(Of T)

        ''' <summary>
        ''' inserts a range of items in the list
        ''' </summary>
        ''' <param name="index">index to insert the items</param>
        ''' <param name="collection">a collection of items</param>
        Sub InsertRange(index As Integer, collection As IEnumerable(Of T))

        ''' <summary>
        ''' adds a range of items to the list
        ''' </summary>
        ''' <param name="collection">a collection of items</param>
        Sub AddRange(collection As IEnumerable(Of T))

        ''' <summary>
        ''' removes a particular range of items from the list
        ''' </summary>
        Sub RemoveRange(collection As IEnumerable(Of T))

        ''' <summary>
        ''' replaces all current items with an input collection of items
        ''' </summary>
        ''' <param name="collection"></param>
        Sub ReplaceAll(collection As IEnumerable(Of T))

    End Interface

End Namespace
