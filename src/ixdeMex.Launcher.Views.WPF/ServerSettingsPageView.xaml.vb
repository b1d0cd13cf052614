Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' Code-behind stays empty: the server dialog is shown by bindings in ServerSettingsPageView.xaml.
''' </summary>
Public Class ServerSettingsPageView

End Class
End Namespace
