' Returns a live project proxy for a project ID, asynchronously.
Namespace ixdeMex.Launcher.Services

  Public Interface ILiveProjectProxyManager

    Function GetLiveProjectAsync(projectID As Long) As Task(Of ILiveProjectProxy)

  End Interface

End Namespace
