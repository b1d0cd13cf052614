' An immutable record of the object, property name and value that a validator checks. The source
' and name are required, but the value may be Nothing.
Namespace Validation
Public Class ValidationTarget
    Private _Source As IValidatable
    Private _PropertyName As String
    Private _Value As Object

    Public Sub New(source As IValidatable, propertyName As String, value As Object)
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
        If String.IsNullOrEmpty(propertyName) Then Throw New ArgumentException("cannot be null or empty", NameOf(propertyName))
        _Source = source
        _PropertyName = propertyName
        _Value = value
    End Sub

    Public ReadOnly Property Source As IValidatable
        Get
            Return _Source
        End Get
    End Property
    Public ReadOnly Property PropertyName As String
        Get
            Return _PropertyName
        End Get
    End Property
    Public ReadOnly Property Value As Object
        Get
            Return _Value
        End Get
    End Property
End Class

End Namespace
