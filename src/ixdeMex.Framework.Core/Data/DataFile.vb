' Pairs a required non-empty name with a byte sequence; the data may be Nothing and is stored as
' given.
Namespace Data
Public Class DataFile
    Private ReadOnly _Name As String
    Private ReadOnly _Data As IEnumerable(Of Byte)

    Public Sub New(name As String, data As IEnumerable(Of Byte))
        ' Both Nothing and the empty string are rejected.
        If String.IsNullOrEmpty(name) Then Throw New ArgumentException("cannot be null or empty", NameOf(name))
        _Name = name
        _Data = data
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Data As IEnumerable(Of Byte)
        Get
            Return _Data
        End Get
    End Property
End Class
End Namespace
