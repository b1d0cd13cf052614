// Stand-in for the GeoServer (another program, not in this repository). It serves the launcher's calls on the
// project's own 010 server classes and computes every answer from its data file (GeoServerData); it is not the
// real server.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Threading;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.GeoServer.Launcher.Comms;

namespace GeoServer
{
    public class GeoServerStandIn : CALVIZORequestResponseServer
    {
        private readonly GeoServerData _data;
        private readonly string _clientFolder;
        private readonly TimeSpan _uptimeInterval;
        private readonly Stopwatch _uptime = new Stopwatch();
        // The project each connection named (GetServerInfo or InitializeRelay); its events go to that connection.
        private readonly ConcurrentDictionary<TCPMultiServerConnection, long> _connectionProjects = new ConcurrentDictionary<TCPMultiServerConnection, long>();
        private Timer _uptimeTimer;

        public GeoServerStandIn(GeoServerData data, string clientFolder, TimeSpan uptimeInterval)
            : this(data, clientFolder, uptimeInterval, new GeoServerRequests(data))
        {
        }

        private GeoServerStandIn(GeoServerData data, string clientFolder, TimeSpan uptimeInterval, GeoServerRequests requests)
            : base(new DelegateRequestRouter(requests.Route))
        {
            _data = data ?? throw new ArgumentNullException(nameof(data));
            _clientFolder = Path.GetFullPath(clientFolder ?? throw new ArgumentNullException(nameof(clientFolder)));
            _uptimeInterval = uptimeInterval;
        }

        /// <summary>Loads the data file; its ClientFolder is taken relative to the file.</summary>
        public static GeoServerStandIn FromDataFile(string dataFile, TimeSpan uptimeInterval)
        {
            var data = GeoServerData.Load(dataFile);
            var folder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(dataFile)), data.ClientFolder ?? "Client");
            return new GeoServerStandIn(data, folder, uptimeInterval);
        }

        public void Start(int port)
        {
            var types = new CALVIZOCompatibilityPayloadTypes()
                            .AddAssembly(typeof(GetLauncherSmartSearchResultsCountRequest).Assembly)
                            .AddAssembly(typeof(LauncherUserDTO).Assembly);
            _uptime.Restart();
            Start(port, types);
            _uptimeTimer = new Timer(_ => BroadcastUptime(), null, _uptimeInterval, _uptimeInterval);
        }

        private void BroadcastUptime()
        {
            try
            {
                BroadcastEvent("ServerUptimeUpdated", UptimeSeconds);
            }
            catch (Exception)
            {
                // The next tick tries again.
            }
        }

        public void Stop()
        {
            _uptimeTimer?.Dispose();
            _uptimeTimer = null;
            Shutdown();
        }

        private long UptimeSeconds => (long)_uptime.Elapsed.TotalSeconds;

        // ---- calls by name (the client unwraps CALVIZOResponseObject(Of T) and throws its Ex) ----

        public CALVIZOResponseObject<string> GetRequiredClientVersion()
        {
            return new CALVIZOResponseObject<string>(_data.RequiredClientVersion);
        }

        public CALVIZOResponseObject<object> TestLogin(string userID, string passwordHash)
        {
            return Answer<object>(() =>
            {
                Authenticate(userID, passwordHash);
                return null;
            });
        }

        public CALVIZOResponseObject<List<LauncherProjectSummaryDTO>> GetProjects(string userID, string passwordHash)
        {
            return Answer(() =>
            {
                var user = Authenticate(userID, passwordHash);
                return _data.Projects.Where(x => x.HasMember(user.UserName))
                                     .Select(x => new LauncherProjectSummaryDTO { ID = x.ID, Name = x.Name })
                                     .ToList();
            });
        }

        /// <summary>
        /// Without a user name (a server saved without credentials) the project's summary is public; with one, the
        /// credentials and the user's access to the project are checked.
        /// </summary>
        public CALVIZOResponseObject<LauncherServerInfoDTO> GetServerInfo(string userID, string passwordHash, long projectID, TCPMultiServerConnection connection)
        {
            return Answer(() =>
            {
                var project = FindProject(projectID);
                if (!string.IsNullOrEmpty(userID))
                {
                    var user = Authenticate(userID, passwordHash);
                    if (!project.HasMember(user.UserName))
                        throw new UnauthorizedAccessException($"User '{userID}' may not see project {projectID}.");
                }

                var info = new LauncherServerInfoDTO
                {
                    ServerUptimeSeconds = UptimeSeconds,
                    ServerSoftwareVersion = _data.SoftwareVersion,
                    RequiredClientVersion = _data.RequiredClientVersion,
                    ProjectDetails = new LauncherProjectDetailsDTO
                    {
                        ProjectName = project.Name,
                        ActiveAlarmEvents = GetAlarms(project),
                        ConnectedUsers = GetConnectedUsers(project)
                    }
                };
                BindConnection(connection, project);
                return info;
            });
        }

        public CALVIZOResponseObject<object> InitializeRelay(string projectGUID, TCPMultiServerConnection connection)
        {
            return Answer<object>(() =>
            {
                var project = _data.Projects.FirstOrDefault(x => Guid.TryParse(x.GUID, out var guid) && Guid.TryParse(projectGUID, out var asked) && guid == asked);
                if (project == null)
                    throw new InvalidOperationException($"No project with GUID '{projectGUID}' is served here; relay refused.");
                BindConnection(connection, project);
                return null;
            });
        }

        public CALVIZOResponseObject<List<ixdeMexFileInfo>> GetFileList(int blockSize)
        {
            return Answer(() =>
            {
                CheckBlockSize(blockSize);
                return GetClientFiles().Select(path =>
                {
                    var bytes = File.ReadAllBytes(path);
                    return new ixdeMexFileInfo
                    {
                        FileName = GetRelativeName(path),
                        BlockCount = (bytes.Length + blockSize - 1) / blockSize,
                        Hash = ComputeHash(bytes)
                    };
                }).ToList();
            });
        }

        /// <summary>Block numbers start at 1; only files of the client folder are served.</summary>
        public CALVIZOResponseObject<ixdeMexFileBlock> GetFileBlock(string fileName, int blockNumber, int blockSize)
        {
            return Answer(() =>
            {
                CheckBlockSize(blockSize);
                var path = GetClientFiles().FirstOrDefault(x => string.Equals(GetRelativeName(x), fileName, StringComparison.OrdinalIgnoreCase));
                if (path == null)
                    throw new FileNotFoundException($"'{fileName}' is not a client file.");

                var bytes = File.ReadAllBytes(path);
                var blockCount = (bytes.Length + blockSize - 1) / blockSize;
                if (blockNumber < 1 || blockNumber > blockCount)
                    throw new ArgumentOutOfRangeException(nameof(blockNumber), $"Block {blockNumber} of '{fileName}' does not exist (1 to {blockCount}).");

                var offset = (long)(blockNumber - 1) * blockSize;
                var data = new byte[Math.Min(blockSize, bytes.Length - offset)];
                Array.Copy(bytes, offset, data, 0, data.Length);
                return new ixdeMexFileBlock { BlockIndex = blockNumber, BlockData = data };
            });
        }

        /// <summary>Used as the file's cache key by the launcher: SHA-256 of its bytes, in hex.</summary>
        public static string ComputeHash(byte[] bytes)
        {
            using (var sha = SHA256.Create())
            {
                return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "");
            }
        }

        // ---- pushed events ----

        private void BindConnection(TCPMultiServerConnection connection, ProjectData project)
        {
            if (connection == null) return;
            if (_connectionProjects.TryGetValue(connection, out var current) && current == project.ID) return;
            _connectionProjects[connection] = project.ID;

            // A connection learns its project's state as soon as it names the project.
            SendTo(connection, "ProjectNameUpdated", project.Name);
            SendTo(connection, "ProjectConnectedUsersUpdated", GetConnectedUsers(project));
            SendTo(connection, "ProjectActiveAlarmEventsUpdated", GetAlarms(project));
        }

        private void SendTo(TCPMultiServerConnection connection, string eventName, object value)
        {
            try
            {
                connection.Send(GenerateEventBytes(eventName, value));
            }
            catch (Exception)
            {
                // A dropped connection gets no events; ConnectionDropped forgets it.
            }
        }

        protected override void ConnectionDropped(TCPMultiServer sender, TCPMultiServerConnection droppedConnection)
        {
            _connectionProjects.TryRemove(droppedConnection, out _);
        }

        // ---- data ----

        private UserData Authenticate(string userID, string passwordHash)
        {
            var user = _data.FindUser(userID);
            if (user == null || string.IsNullOrEmpty(passwordHash) || !string.Equals(user.PasswordHash, passwordHash, StringComparison.Ordinal))
                throw new UnauthorizedAccessException("Invalid user name or password.");
            return user;
        }

        private ProjectData FindProject(long projectID)
        {
            return _data.Projects.FirstOrDefault(x => x.ID == projectID)
                   ?? throw new ArgumentException($"Project {projectID} does not exist.", nameof(projectID));
        }

        private List<LauncherAlarmInfoDTO> GetAlarms(ProjectData project)
        {
            return project.ActiveAlarms.Select(x => new LauncherAlarmInfoDTO { Info = x.Info, Level = x.Level, LevelName = x.LevelName, Color = x.Color }).ToList();
        }

        private List<LauncherUserDTO> GetConnectedUsers(ProjectData project)
        {
            return project.ConnectedUsers.Select(x => _data.FindUser(x.UserName))
                          .Where(x => x != null)
                          .Select(x => new LauncherUserDTO { UserName = x.UserName, FirstName = x.FirstName, LastName = x.LastName })
                          .ToList();
        }

        private IEnumerable<string> GetClientFiles()
        {
            return Directory.GetFiles(_clientFolder, "*", SearchOption.AllDirectories).OrderBy(x => x, StringComparer.Ordinal);
        }

        // Relative to the client folder, with '/' so that the launcher's Path.Combine works on any system.
        private string GetRelativeName(string path)
        {
            return path.Substring(_clientFolder.TrimEnd(Path.DirectorySeparatorChar).Length + 1)
                       .Replace(Path.DirectorySeparatorChar, '/');
        }

        private static void CheckBlockSize(int blockSize)
        {
            if (blockSize <= 0)
                throw new ArgumentOutOfRangeException(nameof(blockSize), "The block size must be greater than 0.");
        }

        // A failure travels in the reply's Ex, which the client throws.
        private static CALVIZOResponseObject<T> Answer<T>(Func<T> answer)
        {
            try
            {
                return new CALVIZOResponseObject<T>(answer());
            }
            catch (Exception ex)
            {
                return new CALVIZOResponseObject<T>(ex);
            }
        }
    }
}
