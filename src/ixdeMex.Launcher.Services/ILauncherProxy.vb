' Contract for the launcher's link to a server, built on the comms framework's request/response
' and event clients. A caller connects with a host and proxy settings, optionally synchronously,
' and may set up a relay for a project GUID. It then makes calls with a user ID and password hash
' to list projects, test logins and read server info, or it fetches files as a list and then block
' by block with a block size. Changes to connection status, project name, users, alarms and uptime
' arrive as events.
Imports ixdeMex.Framework.Comms
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types

Namespace ixdeMex.Launcher.Services

  Public Interface ILauncherProxy
    Inherits IRequestResponseClient, IEventClient

    Event ConnectionStatusChanged(status As LauncherConnectionStatus)
    Event ProjectNameUpdated(NewProjectName As String)
    Event ProjectConnectedUsersUpdated(NewConnectedUsers As List(Of LauncherUserDTO))
    Event ProjectActiveAlarmEventsUpdated(NewAlarmEvents As List(Of LauncherAlarmInfoDTO))
    Event ServerUptimeUpdated(NewUptime As Long)

    ReadOnly Property ProxyConnectionStatus As LauncherConnectionStatus

    Function GetRequiredClientVersion() As String
    Function GetFileList(BlockSize As Integer) As List(Of ixdeMexFileInfo)
    Function GetFileBlock(FileName As String, BlockNumber As Integer, BlockSize As Integer) As ixdeMexFileBlock
    Sub Connect(host As String, proxyMode As ProxyMode, proxyHost As String, proxyUsername As String, proxyPassword As String, Optional synchronous As Boolean = False)
    Sub InitializeRelay(projectGUID As String)
    Function GetProjects(userID As String, passwordHash As String) As List(Of LauncherProjectSummaryDTO)
    Sub TestLogin(UserID As String, PasswordHash As String)
    Function GetServerInfo(UserID As String, PasswordHash As String, ProjectID As Long) As LauncherServerInfoDTO
    Sub Disconnect()

  End Interface

End Namespace
