Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' Code-behind stays empty: the link is shown by bindings in LinkView.xaml.
''' </summary>
Public Class LinkView

End Class
End Namespace
