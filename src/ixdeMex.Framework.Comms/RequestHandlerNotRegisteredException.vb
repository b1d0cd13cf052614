''' <summary>
''' Thrown when no handler is registered; the Type constructor puts the request type into the
''' message.
''' </summary>
Public Class RequestHandlerNotRegisteredException
    Inherits Exception

    Public Sub New(requestType As Type)
        Me.New(String.Format("Request Handler not registered for request: {0}", requestType))
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
