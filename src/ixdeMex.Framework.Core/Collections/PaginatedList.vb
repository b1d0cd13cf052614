' A list holding one page of items; TotalItems is the count across all pages, set at construction
' and independent of Count.
Namespace Collections
Public Class PaginatedList(Of T)
    Inherits List(Of T)
    Implements IPaginatedList(Of T)

    Public Sub New(totalItems As Integer)
        _TotalItems = totalItems
    End Sub

    Public Sub New(items As IEnumerable(Of T), totalItems As Integer)
        MyBase.New(items)
        _TotalItems = totalItems
    End Sub

    Public ReadOnly Property TotalItems As Integer Implements IPaginatedList(Of T).TotalItems
End Class
End Namespace
