Imports System
Imports System.Collections

Namespace Collections

    ''' <summary>
    ''' represents a pseudo working not-generic IList that allows adding,
    ''' inserting,removing and replacing a range of items.
    ''' </summary>
    Public Interface IRangeList
        Inherits IList

        ''' <summary>
        ''' Untyped counterpart of IRangeList(Of T), so range methods take any IEnumerable and
        ''' element types are not checked here. IsEmpty reports a list with no items.
        ''' </summary>
        ReadOnly Property IsEmpty As Boolean

        ''' <summary>
        ''' inserts a range of items in the list
        ''' </summary>
        ''' <param name="index">index to insert the items</param>
        ''' <param name="collection">a collection of items</param>
        Sub InsertRange(index As Integer, collection As IEnumerable)

        ''' <summary>
        ''' adds a range of items to the list
        ''' </summary>
        ''' <param name="collection">a collection of items</param>
        Sub AddRange(collection As IEnumerable)

        ''' <summary>
        ''' removes a particular range of items from the list
        ''' </summary>
        Sub RemoveRange(collection As IEnumerable)

        ''' <summary>
        ''' replaces all current items with an input collection of items
        ''' </summary>
        ''' <param name="collection"></param>
        Sub ReplaceAll(collection As IEnumerable)

    End Interface

End Namespace
