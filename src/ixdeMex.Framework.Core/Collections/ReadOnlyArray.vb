' Wraps an array in a read-only view with value equality: two instances are equal when they hold
' equal elements in the same order. The constructor computes the hash once from the length and
' each element. Equals uses that hash to reject quickly before it compares element by element.
' Indexing and enumeration read the wrapped array directly.
Imports ixdeMex.Framework.Core.Utilities

Namespace Collections
Public Class ReadOnlyArray(Of T)
    Implements IEnumerable(Of T)
    Implements IEquatable(Of ReadOnlyArray(Of T))

    Private ReadOnly _HashCode As Integer

    Private ReadOnly _Elements As T()

    Public Sub New(elements As T())
        If elements Is Nothing Then
            Throw New ArgumentNullException(NameOf(elements))
        End If

        ' The array is held as passed, so the cached hash reflects its contents at construction.
        _Elements = elements

        Dim hashCode As Long = elements.Length
        For i As Integer = 0 To elements.Length - 1
            ' The arithmetic runs in Long, and the mask keeps the value in 0..2^31-1, so the
            ' multiply never overflows and the final narrowing fits Int32. Example for two Integer
            ' zeros: start 2, then 2*397=794, then 794*397=315218.
            hashCode = ((hashCode * 397) Xor EqualityComparer(Of T).Default.GetHashCode(elements(i))) And &H7FFFFFFFL
        Next
        _HashCode = hashCode.ToUncheckedInteger
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return _Elements.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As T
        Get
            Return _Elements(index)
        End Get
    End Property

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Overloads Function Equals(other As ReadOnlyArray(Of T)) As Boolean Implements IEquatable(Of ReadOnlyArray(Of T)).Equals
        If other Is Nothing Then
            Return False
        End If
        ' Unequal hashes prove the arrays differ; equal hashes still need the element loop below.
        If _HashCode <> other._HashCode Then
            Return False
        End If
        If ReferenceEquals(_Elements, other._Elements) Then
            Return True
        End If
        If _Elements.Length <> other._Elements.Length Then
            Return False
        End If
        For i As Integer = 0 To _Elements.Length - 1
            ' Object.Equals handles Nothing elements on either side.
            If Object.Equals(_Elements(i), other._Elements(i)) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If ReferenceEquals(Nothing, obj) Then
            Return False
        End If
        If ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' The runtime types must match exactly, so an instance of a derived class never equals a
        ' base instance.
        If obj.GetType IsNot Me.GetType Then
            Return False
        End If
        Return Equals(DirectCast(obj, ReadOnlyArray(Of T)))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _HashCode
    End Function

    Public Shared Operator =(left As ReadOnlyArray(Of T), right As ReadOnlyArray(Of T)) As Boolean
        Return Object.Equals(left, right)
    End Operator

    Public Shared Operator <>(left As ReadOnlyArray(Of T), right As ReadOnlyArray(Of T)) As Boolean
        Return Object.Equals(left, right) = False
    End Operator

    Public Iterator Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        For i As Integer = 0 To _Elements.Length - 1
            Yield _Elements(i)
        Next
    End Function
End Class
End Namespace
