' Wraps one validator's error message, and ToString falls back to the type name when the message
' is Nothing.
Namespace Validation
Public Class ValidationResult

    ''' <summary>
    ''' This is never assigned, so it is Nothing, and rules treat any non-Nothing result as an
    ''' error.
    ''' </summary>
    Public Shared ReadOnly Success As ValidationResult
    Private _ErrorMessage As String
    Public ReadOnly Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    Public Sub New(errorMessage As String)
        _ErrorMessage = errorMessage
    End Sub
    Public Overrides Function ToString() As String
        Return If(ErrorMessage, MyBase.ToString)
    End Function
End Class
End Namespace
