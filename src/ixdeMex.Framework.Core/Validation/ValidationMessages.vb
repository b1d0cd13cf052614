' Holds the default validation error text, read from the resources once.
Namespace Validation
Public NotInheritable Class ValidationMessages
    Public Shared DefaultError As String = My.Resources.Validation.DefaultError
End Class
End Namespace
