' Fetches project summaries from a remote endpoint on a thread-pool task, using connection details
' from either a Server or a Project. Both overloads run the same steps on the one injected proxy:
' connect, set up a relay when the proxy mode is Relay, request the projects with credentials,
' then disconnect in a Finally block that discards its own errors.
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types
Imports ixdeMex.Framework.Comms

Namespace ixdeMex.Launcher.Services
Public Class LiveServerService
  Implements ILiveServerService

  Private ReadOnly _Proxy As ILauncherProxy

  Public Sub New(ByVal proxy As ILauncherProxy)
    If proxy Is Nothing Then Throw New ArgumentNullException("proxy")
    _Proxy = proxy
  End Sub

  Function GetProjectsAsync(ByVal server As Server) As Task(Of IEnumerable(Of LauncherProjectSummaryDTO)) Implements ILiveServerService.GetProjectsAsync
    If server Is Nothing Then Throw New ArgumentNullException("server")
    ' The null check runs before Task.Run, so a null server throws straight to the caller instead
    ' of faulting the returned task.
    Return Task.Run(Of IEnumerable(Of LauncherProjectSummaryDTO))(Function()
                      _Proxy.Connect(server.Host, server.ProxyMode, server.ProxyHost, server.ProxyUsername, server.ProxyPassword, True)
                      Try
                        If server.ProxyMode = ProxyMode.Relay Then _Proxy.InitializeRelay(server.ProxyProjectGUID)
                        Return _Proxy.GetProjects(server.DefaultUsername, server.DefaultPasswordHash)
                      Finally
                        ' Disconnect errors are swallowed so they cannot replace the GetProjects
                        ' result or hide an exception already leaving the Try.
                        Try
                          _Proxy.Disconnect()
                        Catch x As Exception
                        End Try
                      End Try
                    End Function)
  End Function

  Function GetProjectsAsync(ByVal project As Project) As Task(Of IEnumerable(Of LauncherProjectSummaryDTO)) Implements ILiveServerService.GetProjectsAsync
    If project Is Nothing Then Throw New ArgumentNullException("project")
    Return Task.Run(Of IEnumerable(Of LauncherProjectSummaryDTO))(Function()
                      _Proxy.Connect(project.Host, project.ProxyMode, project.ProxyHost, project.ProxyUsername, project.ProxyPassword, True)
                      Try
                        If project.ProxyMode = ProxyMode.Relay Then _Proxy.InitializeRelay(project.ProxyProjectGUID)
                        ' Unlike the Server overload, this sends the project's own Username and
                        ' PasswordHash instead of the default credentials.
                        Return _Proxy.GetProjects(project.Username, project.PasswordHash)
                      Finally
                        Try
                          _Proxy.Disconnect()
                        Catch x As Exception
                        End Try
                      End Try
                    End Function)
  End Function

End Class
End Namespace
