''' <summary>
''' Implemented by types that can render themselves as a hex color string.
''' </summary>
Public Interface IHexColor
    Function ToHex() As String
End Interface
