Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' Code-behind stays empty: the links panel is shown by bindings in LinksManagerView.xaml.
''' </summary>
Public Class LinksManagerView

End Class
End Namespace
