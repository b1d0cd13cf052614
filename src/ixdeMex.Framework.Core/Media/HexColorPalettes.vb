' Holds three fixed lists of six-digit "#rrggbb" strings, so ParseHexColor gives each one an alpha
' of FF. MetroUI has 16 entries and MaterialMain has 20. MaterialDark's 90 entries come in groups
' of five shades, and each group ends with the matching MaterialMain entry.
Namespace Media
Public NotInheritable Class HexColorPalettes
  ''' <summary>
  ''' Upper and lower case digits are mixed across the sets, and ParseHexColor reads both.
  ''' </summary>
  Private Shared _MetroUI As String() = New String() {"#2b5797", "#da532c", "#1e7145", "#1d1d1d", "#603cba", "#ff0097", "#2d89ef", "#e3a21a", "#00a300", "#ee1111", "#7e3878", "#00aba9", "#ffc40d", "#99b433", "#9f00a7", "#b91d47"}

  Private Shared _MaterialMain As String() = New String() {"#f44336", "#E91E63", "#9C27B0", "#673AB7", "#3F51B5", "#2196F3", "#03A9F4", "#00BCD4", "#009688", "#4CAF50", "#8BC34A", "#CDDC39", "#FFEB3B", "#FFC107", "#FF9800", "#FF5722", "#795548", "#9E9E9E", "#607D8B", "#212121"}

  Private Shared _MaterialDark As String() = New String() {"#b71c1c", "#c62828", "#d32f2f", "#e53935", "#f44336", "#004D40", "#00695C", "#00796B", "#00897B", "#009688", "#880E4F", "#AD1457", "#C2185B", "#D81B60", "#E91E63", "#1B5E20", "#2E7D32", "#388E3C", "#43A047", "#4CAF50", "#4A148C", "#6A1B9A", "#7B1FA2", "#8E24AA", "#9C27B0", "#33691E", "#558B2F", "#689F38", "#7CB342", "#8BC34A", "#311B92", "#4527A0", "#512DA8", "#5E35B1", "#673AB7", "#827717", "#9E9D24", "#AFB42B", "#C0CA33", "#CDDC39", "#1A237E", "#283593", "#303F9F", "#3949AB", "#3F51B5", "#F57F17", "#F9A825", "#FBC02D", "#FDD835", "#FFEB3B", "#0D47A1", "#1565C0", "#1976D2", "#1E88E5", "#2196F3", "#FF6F00", "#FF8F00", "#FFA000", "#FFB300", "#FFC107", "#01579B", "#0277BD", "#0288D1", "#039BE5", "#03A9F4", "#E65100", "#EF6C00", "#F57C00", "#FB8C00", "#FF9800", "#006064", "#00838F", "#0097A7", "#00ACC1", "#00BCD4", "#BF360C", "#D84315", "#E64A19", "#F4511E", "#FF5722", "#3E2723", "#4E342E", "#5D4037", "#6D4C41", "#795548", "#263238", "#37474F", "#455A64", "#546E7A", "#607D8B"}

  Public Shared ReadOnly Property MetroUI As String()
    Get
      ' Each getter returns the shared array itself, so writing to an element changes the palette
      ' for every later reader.
      Return _MetroUI
    End Get
  End Property

  Public Shared ReadOnly Property MaterialMain As String()
    Get
      Return _MaterialMain
    End Get
  End Property

  Public Shared ReadOnly Property MaterialDark As String()
    Get
      Return _MaterialDark
    End Get
  End Property
End Class
End Namespace
