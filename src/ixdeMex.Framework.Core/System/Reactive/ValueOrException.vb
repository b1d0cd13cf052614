' Holds either a result value or an exception, with value-based equality over both fields. Each
' constructor sets only one field, so the other keeps its default.
Imports ixdeMex.Framework.Core
Namespace Global.System.Reactive
Public Structure ValueOrException(Of T)

    Public Sub New(ByVal value As T)
        Me.Value = value
    End Sub

    Public Sub New(ByVal exception As Exception)
        Me.Exception = exception
    End Sub

    Public ReadOnly Property Value As T

    Public ReadOnly Property Exception As Exception

    ''' <summary>
    ''' A default instance, or one built with a Nothing exception, reports False here.
    ''' </summary>
    Public ReadOnly Property HasException As Boolean
        Get
            Return Exception IsNot Nothing
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not TypeOf obj Is ValueOrException(Of T) Then
            Return False
        End If
        Dim other = CType(obj, ValueOrException(Of T))
        ' Object.Equals handles Nothing on either side, so two default instances are equal.
        Return Object.Equals(Value, other.Value) AndAlso Object.Equals(Exception, other.Exception)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The exception's hash is used when one is present, otherwise the value's hash, and 0 when
        ' both are Nothing.
        If HasException Then
            Return Exception.GetHashCode
        End If
        If Value IsNot Nothing Then
            Return Value.GetHashCode
        End If
        Return 0
    End Function

End Structure
End Namespace
