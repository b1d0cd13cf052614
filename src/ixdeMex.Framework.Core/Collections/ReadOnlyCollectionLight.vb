' Takes a snapshot of a sequence into a private list and exposes only its count and its
' enumeration. The count is cached at construction. The shared Empty instance uses the private
' constructor, so its count stays zero.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq

Namespace Collections
Public NotInheritable Class ReadOnlyCollectionLight(Of T)
    Implements IReadOnlyCollection(Of T)

    Private ReadOnly _items As IList(Of T)
    Private _Count As Integer

    Public Shared ReadOnly Empty As IReadOnlyCollection(Of T) = New ReadOnlyCollectionLight(Of T)

    Public Sub New(items As IEnumerable(Of T))
        ' ToList copies the items, so later changes to the source sequence are not seen here.
        _items = items.ToList
        _Count = _items.Count
    End Sub

    Private Sub New()
        _items = New List(Of T)
    End Sub

    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
        Get
            Return _Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return _items.GetEnumerator
    End Function

    Private Function NonGenericGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
End Namespace
