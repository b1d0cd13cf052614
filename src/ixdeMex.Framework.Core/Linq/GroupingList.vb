' Stores a key together with a list of elements as an IGrouping, so grouped results can be kept
' and enumerated again. The constructor that takes a list keeps the caller's list itself, so later
' changes to that list show in ItemCount and enumeration. The constructor that takes an existing
' group copies its elements into a new list.
Namespace Linq
''' <summary>
''' Represents a list of elements that share a common key.
''' </summary>
Public Class GroupingList(Of TKey, TElement)
    Implements IGrouping(Of TKey, TElement)

#Region "Constructor"

    ''' <summary>
    ''' Creates a new grouping with the specified key and elements.
    ''' </summary>
    Public Sub New(key As TKey, elements As IList(Of TElement))

        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        If (elements Is Nothing) Then Throw New ArgumentNullException("elements")

        _Key = key
        _Elements = elements

    End Sub

    Public Sub New(group As IGrouping(Of TKey, TElement))

        If (group Is Nothing) Then Throw New ArgumentNullException("group")

        _Key = group.Key
        ' ToList copies the group's elements once, so this instance owns its own list.
        _Elements = group.ToList

    End Sub

#End Region

#Region "Member Fields"

    Private ReadOnly _Elements As IList(Of TElement)
    Private _Key As TKey

#End Region


#Region "Properties"

    Public ReadOnly Property Key As TKey Implements IGrouping(Of TKey, TElement).Key
        Get
            Return _Key
        End Get
    End Property

    ''' <summary>
    ''' The count is read from the stored list without enumerating it.
    ''' </summary>
    Public ReadOnly Property ItemCount As Integer
        Get
            Return _Elements.Count
        End Get
    End Property

#End Region

#Region "Methods"

    Public Function GetEnumerator() As IEnumerator(Of TElement) Implements IEnumerable(Of TElement).GetEnumerator
        Return _Elements.GetEnumerator
    End Function

    ''' <summary>
    ''' The non-generic enumerator delegates to the typed one, so both walk the same list.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

End Class
End Namespace
