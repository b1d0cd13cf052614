Imports DynamicData

Namespace Reactive

    ''' <summary>
    ''' represents a cache holding one page of items and the total number of items of all pages
    ''' </summary>
    Public Interface IPaginatedObservableCache(Of TObject, TKey)
        Inherits IObservableCache(Of TObject, TKey)

        ReadOnly Property TotalItems As Integer

    End Interface

End Namespace
