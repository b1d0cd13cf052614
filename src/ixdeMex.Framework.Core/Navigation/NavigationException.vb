' Exception for navigation failures that carries only a message.
Namespace Navigation
    Public Class NavigationException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
