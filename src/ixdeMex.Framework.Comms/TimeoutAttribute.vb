''' <summary>
''' Class-level attribute holding a timeout in milliseconds. GetAttribute reads it from an object's
''' runtime type, including attributes inherited from base classes, and returns Nothing when the
''' attribute is absent.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class TimeoutAttribute
    Inherits Attribute

    Private _TimeoutMilliseconds As Long

    Public Shared Function GetAttribute(source As Object) As TimeoutAttribute
        ' A null source throws NullReferenceException at GetType.
        Return source.GetType() _
                     .GetCustomAttributes(GetType(TimeoutAttribute), True) _
                     .Cast(Of TimeoutAttribute)() _
                     .FirstOrDefault()
    End Function

    Public Sub New(timeoutMilliseconds As Long)
        ' The value is stored as given with no range check, so zero or negative timeouts pass
        ' through.
        _TimeoutMilliseconds = timeoutMilliseconds
    End Sub

    Public ReadOnly Property TimeoutMilliseconds As Long
        Get
            Return _TimeoutMilliseconds
        End Get
    End Property
End Class
