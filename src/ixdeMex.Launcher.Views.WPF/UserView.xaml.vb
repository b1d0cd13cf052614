Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' Code-behind stays empty: the user is shown by bindings in UserView.xaml.
''' </summary>
Public Class UserView

End Class
End Namespace
