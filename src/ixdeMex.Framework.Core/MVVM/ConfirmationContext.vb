' Immutable pair of a title and a message, both set once by the constructor.
Namespace MVVM
Friend Class ConfirmationContext
    Public ReadOnly Property Title() As String
    Public ReadOnly Property Message() As String
    Public Sub New(title As String, message As String)
        _Message = message
        _Title = title
    End Sub
End Class
End Namespace
