''' <summary>
''' Exception that carries only a caller-supplied message, passed to the base Exception.
''' </summary>
Public Class CommsV2Exception
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
