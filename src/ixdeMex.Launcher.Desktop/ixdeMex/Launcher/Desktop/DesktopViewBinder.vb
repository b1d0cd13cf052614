' Registers which view displays each view model for the desktop launcher by running a
' convention-based pass over two assemblies and then adding one explicit pairing.
Imports ixdeMex.Framework.WPF.MVVM
Imports ixdeMex.Framework.Core.MVVM
Imports System.Windows.Controls
Imports ixdeMex.Launcher.ViewModels
Imports ixdeMex.Launcher.Views.WPF

Namespace ixdeMex.Launcher.Desktop
Public Class DesktopViewBinder

#Region "Interface"

    Public Shared Sub BindViews()
        Dim binder = New ViewBinder()

        ' Candidates are filtered by base type and name suffix on both sides: view models must
        ' derive from NotificationObject and end in ViewModel, and views must be UserControls
        ' ending in View.
        binder.AutoBind() _
              .FromDataAssembly(GetType(LauncherViewModel).Assembly) _
              .OfBaseDataType(Of NotificationObject) _
              .WithDataSuffix("ViewModel") _
              .OfBaseViewType(Of UserControl) _
              .WithViewSuffix("View") _
              .FromViewAssembly(GetType(LauncherWindow).Assembly) _
              .Bind()

        ' DeletePageViewModel comes from the framework MVVM namespace, not from the launcher
        ' view-model assembly scanned above, so it is paired by hand.
        binder.BindView(Of ixdeMex.Framework.Core.MVVM.DeletePageViewModel, DeletePageView)()
    End Sub

#End Region

End Class
End Namespace
