Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' Code-behind stays empty: the alarm is shown by bindings in AlarmEventView.xaml.
''' </summary>
Public Class AlarmEventView

End Class
End Namespace
