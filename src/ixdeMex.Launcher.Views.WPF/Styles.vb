' Exposes shared sidebar, page and tile style dictionaries, each loaded once by the shared
' constructor from a XAML file packed in the views assembly.
Imports System
Imports System.Windows

Namespace ixdeMex.Launcher.Views.WPF
Public Class Styles
    Public Shared ReadOnly Property Sidebar As ResourceDictionary
    Public Shared ReadOnly Property Page As ResourceDictionary
    Public Shared ReadOnly Property Tile As ResourceDictionary

    Shared Sub New()
        Load(Sidebar, "/Styles/SidebarStyles.xaml")
        Load(Page, "/Styles/PageStyles.xaml")
        Load(Tile, "/Styles/TileStyles.xaml")
    End Sub

    ''' <summary>
    ''' The pack URI appends path straight after "component", so path must begin with a slash, e.g.
    ''' "/Styles/PageStyles.xaml".
    ''' </summary>
    Private Shared Sub Load(ByRef variable As ResourceDictionary, ByVal path As String)
        variable = New ResourceDictionary() With {
            .Source = New Uri($"pack://application:,,,/ixdeMex.Launcher.Views.WPF;component{path}", UriKind.RelativeOrAbsolute)
        }
    End Sub
End Class
End Namespace
