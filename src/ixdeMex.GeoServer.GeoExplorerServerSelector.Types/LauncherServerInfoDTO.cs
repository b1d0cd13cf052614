using System.Collections.Generic;

namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// The server's answer to GetServerInfo. RequiredClientVersion is a System.Version string;
    /// ProjectDetails is null when no project was asked for.
    /// </summary>
    public class LauncherServerInfoDTO
    {
        public long ServerUptimeSeconds { get; set; }
        public string ServerSoftwareVersion { get; set; }
        public string RequiredClientVersion { get; set; }
        public LauncherProjectDetailsDTO ProjectDetails { get; set; }
    }

    /// <summary>
    /// The live state of one project: its name, active alarms and connected users.
    /// </summary>
    public class LauncherProjectDetailsDTO
    {
        public string ProjectName { get; set; }
        public List<LauncherAlarmInfoDTO> ActiveAlarmEvents { get; set; }
        public List<LauncherUserDTO> ConnectedUsers { get; set; }
    }
}
