' Lets a field carry a settable format string, held as text.
Namespace MVVM

Public Interface IFormattableField

    Property Formatter() As String

End Interface
End Namespace
