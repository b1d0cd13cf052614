''' <summary>
''' Class-only attribute listing exception types. Writing no arguments yields an empty array, while
''' passing an explicit Nothing throws ArgumentNullException.
''' </summary>
<AttributeUsage(AttributeTargets.Class)> _
Public Class ResponseExceptionsAttribute
    Inherits Attribute

    Private _ExceptionTypes As Type()
    Public Sub New(ParamArray exceptionTypes As Type())
        If exceptionTypes Is Nothing Then Throw New ArgumentNullException("exceptionTypes")

        _ExceptionTypes = exceptionTypes
    End Sub
    Public ReadOnly Property ExceptionTypes As Type()
        Get
            Return _ExceptionTypes
        End Get
    End Property
End Class
