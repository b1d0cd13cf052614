' Exposes the hex-string palettes from HexColorPalettes as ArgbColor arrays, each parsed once when
' the shared fields initialize. Each property returns the shared array itself, so any change a
' caller makes to an element is seen by every later reader.
Namespace Media
Public NotInheritable Class ARGBColorPalettes

#Region "Member Fields"

    Private Shared _MetroUI() As ArgbColor = ToARGB(HexColorPalettes.MetroUI)
    Private Shared _MaterialMain() As ArgbColor = ToARGB(HexColorPalettes.MaterialMain)
    Private Shared _MaterialDark() As ArgbColor = ToARGB(HexColorPalettes.MaterialDark)

#End Region

    Public Shared ReadOnly Property MetroUI() As ArgbColor()
        Get
            Return _MetroUI
        End Get
    End Property

    Public Shared ReadOnly Property MaterialMain() As ArgbColor()
        Get
            Return _MaterialMain
        End Get
    End Property

    Public Shared ReadOnly Property MaterialDark() As ArgbColor()
        Get
            Return _MaterialDark
        End Get
    End Property

    Private Shared Function ToARGB(values As IEnumerable(Of String)) As ArgbColor()
        ' Each string goes through the ArgbColor(String) constructor, so a null or empty entry
        ' becomes opaque white.
        Return values.Select(Function(x) New ArgbColor(x)).ToArray
    End Function

End Class
End Namespace
