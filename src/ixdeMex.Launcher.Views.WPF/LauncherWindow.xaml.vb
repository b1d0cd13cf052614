Imports System.Windows
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Launcher.ViewModels

Namespace ixdeMex.Launcher.Views.WPF
''' <summary>
''' The launcher's main window; its DataContext is the LauncherViewModel. No view model loads the
''' server list or the links by itself, so the window runs both load commands once it has loaded.
''' </summary>
Partial Public Class LauncherWindow

    Private Sub LauncherWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim launcher = TryCast(DataContext, LauncherViewModel)
        If launcher Is Nothing Then Return

        launcher.LoadProjectsCommand.TryExecute()
        launcher.LinksManager.LoadLinksCommand.TryExecute()
    End Sub

End Class
End Namespace
