Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Collections

    ''' <summary>
    ''' represents a list that can sort its items in place
    ''' </summary>
    Public Interface ISortableList(Of T)

        Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of T))

        Sub Sort(comparison As Comparison(Of T))

        Sub Sort(Optional comparer As IComparer(Of T) = Nothing)

    End Interface

    ''' <summary>
    ''' represents a read-only, observable view of TValue items derived from a source of TSource
    ''' items
    ''' </summary>
    Public Interface IDerivedCollection(Of TSource, TValue)
        Inherits IReadOnlyList(Of TValue),
                 INotifyCollectionChanged,
                 IDisposable

        ''' <summary>
        ''' when True, disposing the collection disposes its source too
        ''' </summary>
        Property DisposeSource As Boolean

        ReadOnly Property Source As IEnumerable(Of TSource)

    End Interface

    ''' <summary>
    ''' represents a read-only, observable collection that owns the subscriptions filling it and
    ''' ends them when disposed
    ''' </summary>
    Public Interface IManagedCollection(Of T)
        Inherits IReadOnlyList(Of T),
                 INotifyCollectionChanged,
                 IDisposable

    End Interface

    ''' <summary>
    ''' represents one page of items and the total number of items of all pages
    ''' </summary>
    Public Interface IPaginatedList(Of T)
        Inherits IList(Of T)

        ReadOnly Property TotalItems As Integer

    End Interface

End Namespace
