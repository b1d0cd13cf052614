' Splits a line into tokens on one or more separator characters, optionally trimming the whole
' line first.
Namespace Data
''' <summary>
''' Tokenize a string using the specified character separators.
''' </summary>
Public Class StringSplitTokenizer
    Implements ITokenizer

#Region " Constructor "
    Public Sub New(Optional trimLine As Boolean = True,
                      Optional characterSeparator As Char = DEFAULT_SEPARATOR)
        Me.New(trimLine, New Char() {characterSeparator})
    End Sub
    ''' <summary>
    ''' Passing Nothing for the separators falls back to a comma; an empty array is kept, and
    ''' String.Split then splits on whitespace.
    ''' </summary>
    Public Sub New(trimLine As Boolean, ParamArray characterSeparator As Char())
        Me._TrimLine = trimLine
        Me._CharacterSeparator = If(characterSeparator Is Nothing, New Char() {DEFAULT_SEPARATOR}, characterSeparator)
    End Sub
#End Region

#Region " Constant "
    Public Const DEFAULT_SEPARATOR As Char = ","c
#End Region

#Region " Public Properties "
    Private _CharacterSeparator As Char()
    Public ReadOnly Property CharacterSeparator() As Char()
        Get
            Return Me._CharacterSeparator
        End Get
    End Property

    Private _TrimLine As Boolean
    Public ReadOnly Property TrimLine() As Boolean
        Get
            Return Me._TrimLine
        End Get
    End Property
#End Region

#Region " Public Methods "
    Public Function Tokenize(input As String) As String() Implements ITokenizer.Tokenize
        ' Only the ends of the line are trimmed, not each token: " a, b ,c " becomes "a", " b ",
        ' "c". An empty line yields one empty token.
        If Me.TrimLine Then
            input = input.Trim
        End If

        Return input.Split(Me.CharacterSeparator)
    End Function
#End Region

End Class
End Namespace
