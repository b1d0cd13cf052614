' Carries one line's tokens with its line number, which also serves as the emptiness marker.
Namespace Data
Public Structure TokenizedRow

    Public Sub New(lineNumber As Integer, tokens As String())
        Me._LineNumber = lineNumber
        Me._Tokens = tokens
    End Sub

    Private _LineNumber As Integer
    Public ReadOnly Property LineNumber As Integer
        Get
            Return Me._LineNumber
        End Get
    End Property

    Private _Tokens As String()
    Public ReadOnly Property Tokens As String()
        Get
            Return Me._Tokens
        End Get
    End Property
    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' A default TokenizedRow has line number 0 and so reports empty, as does any row built
            ' with line number 0.
            Return (Me.LineNumber = 0)
        End Get
    End Property

End Structure
End Namespace
