' Holds the double quote character in a shared, settable property.
Namespace Data
Public NotInheritable Class Characters
    Public Shared Property DoubleQuote As Char = ControlChars.Quote

    Private Sub New()
    End Sub
End Class
End Namespace
