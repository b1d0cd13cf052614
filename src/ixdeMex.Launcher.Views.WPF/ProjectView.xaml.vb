' Declares the ProjectView class, which adds no members or behavior of its own.
Imports System.Windows.Controls

Namespace ixdeMex.Launcher.Views.WPF
Public Class ProjectView

End Class
End Namespace
