''' <summary>
''' Event data that carries a method name and its argument array; both properties can be changed
''' after construction.
''' </summary>
Public Class ServerMessageEventArgs
    Inherits EventArgs

    Public Property MethodName As String
    Public Property Parameters As Object()

    Public Sub New(methodName As String, parameters() As Object)
        Me.MethodName = methodName
        Me.Parameters = parameters
    End Sub

End Class
