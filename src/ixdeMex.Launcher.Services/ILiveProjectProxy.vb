' Async view of one live project. Connection status comes as an observable, alongside a login
' test, server info, smart search summaries and result counts. A launch call reports download
' progress as ProgressPercent. ILiveProjectProxyManager hands out these proxies by project ID.
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types

Namespace ixdeMex.Launcher.Services

  Public Interface ILiveProjectProxy

    ReadOnly Property ObserveConnectionStatus As IObservable(Of LauncherConnectionStatus)

    Function GetServerInfoAsync(username As String, passwordHash As String, projectID As Long) As Task(Of LauncherServerInfoDTO)
    Function TestLoginAsync(username As String, passwordHash As String) As Task
    Function GetSmartSearchSummariesAsync(projectID As Long) As Task(Of List(Of LauncherSmartSearchSummaryDTO))
    Function GetSmartSearchResultsCountAsync(id As Long, resultsTypeName As String) As Task(Of Integer)
    Function LaunchAsync(downloadProgress As IProgress(Of ProgressPercent)) As Task

  End Interface

End Namespace
