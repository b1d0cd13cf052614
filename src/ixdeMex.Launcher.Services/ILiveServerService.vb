' Fetches project summaries from a live server, starting from either a Server or a Project.
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types

Namespace ixdeMex.Launcher.Services

  Public Interface ILiveServerService

    Function GetProjectsAsync(server As Server) As Task(Of IEnumerable(Of LauncherProjectSummaryDTO))
    Function GetProjectsAsync(project As Project) As Task(Of IEnumerable(Of LauncherProjectSummaryDTO))

  End Interface

End Namespace
