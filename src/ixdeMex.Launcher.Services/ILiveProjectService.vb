' Project-level service over a launcher connection. Connect and Disconnect manage the link, with
' host and proxy settings passed to Connect. A caller initializes a project from a Server and
' tests a login. It also checks a client version against the server's requirement and obtains an
' executable path, with progress reported through IProgress. Updates to the project name, alarms,
' connected users, uptime and connection state arrive through observables rather than events.
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types

Namespace ixdeMex.Launcher.Services

  Public Interface ILiveProjectService

    ReadOnly Property WhenProjectNameUpdated As IObservable(Of String)
    ReadOnly Property WhenActiveAlarmsUpdated As IObservable(Of List(Of LauncherAlarmInfoDTO))
    ReadOnly Property WhenConnectedUsersUpdated As IObservable(Of List(Of LauncherUserDTO))
    ReadOnly Property WhenServerUptimeUpdated As IObservable(Of Long)
    ReadOnly Property WhenIsConnectedUpdated As IObservable(Of Boolean)

    Sub Connect(host As String, proxyMode As ProxyMode, proxyHost As String, proxyUsername As String, proxyPassword As String)
    Sub Disconnect()
    Function InitializeProjectAsync(server As Server) As Task(Of LauncherServerInfoDTO)
    Function TestLoginAsync(username As String, passwordHash As String) As Task
    Function HasRequiredVersionAsync(version As String) As Task(Of Boolean)
    Function EnsureVersionAndGetExePathAsync(progress As IProgress(Of ProgressPercent)) As Task(Of String)

  End Interface

End Namespace
