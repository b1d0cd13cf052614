/*
 * Client for the launcher server, built on CALVIZOClientBase. Connect splits "host:port" strings,
 * adds SOCKS5 proxy settings when asked, and opens the connection with the listed payload
 * assemblies. GetResponse sends an IRequest through the remote "GetResponse" function with an
 * optional per-request timeout. It returns the response or throws the error the server reported.
 * The named methods call another GetResponse overload that takes a remote function name. Base
 * status changes are mapped to LauncherConnectionStatus and re-raised, and WhenEvent turns
 * ServerEvent into a typed observable of JSON copies.
 */
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.GeoServer.Launcher.Comms;
using ixdeMex.Launcher.Services;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Reactive.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace ixdeMex.Launcher.Desktop
{
    public class LauncherProxy : CALVIZOClientBase, ILauncherProxy
    {
        /// <summary>
        /// Port used when the host string passed to Connect has no port after a colon.
        /// </summary>
        private readonly int _DefaultPort;

        public LauncherProxy(int defaultPort)
            : base()
        {
            _DefaultPort = defaultPort;

            // Each base status change is translated through GetLauncherConnectionStatus before
            // listeners see it.
            StatusChanged += (e) =>
            {
                ConnectionStatusChanged?.Invoke(GetLauncherConnectionStatus());
            };
        }

        // Important note, many errors in remoteing
        // are captured here where the thrown exception does not serialize
        public TResponse GetResponse<TResponse>(IRequest<TResponse> request) where TResponse : ixdeMex.Framework.Comms.IResponse
        {
            // Holds any failure from the try block; it is thrown after the catch blocks so every
            // failure path leaves through one throw.
            Exception ex = null;

            try
            {
                object[] args = null;
                // An attribute on the request wins over ITimeout. A request with neither is sent
                // without a custom timeout.
                TimeoutAttribute attrib = TimeoutAttribute.GetAttribute(request);

                // Configure custom timeout value
                if (attrib != null)
                {
                    args = new object[] { request, new CALVIZOCustomTimeout((int)attrib.TimeoutMilliseconds) };
                }
                else if (request is ITimeout)
                {
                    TimeSpan span = ((ITimeout)request).TimeoutAfter;
                    // Rounded to whole milliseconds: a TimeoutAfter of 2.5 s gives 2500, and
                    // 1.0004 s gives 1000.
                    args = new object[] { request, new CALVIZOCustomTimeout((int)Math.Round(span.TotalMilliseconds)) };
                }
                else
                {
                    args = new object[] { request };
                }

                TResponse response = CallRemoteFuntion<TResponse>("GetResponse", args);
                // This exception is caught by the CALVIZODataException handler below and rethrown
                // at the end.
                if (response == null) throw new CALVIZODataException("Received a null response");

                // A response that carries a server-side exception is not returned; the exception
                // is rebuilt locally and thrown below.
                if (response.Exception != null)
                {
                    ex = response.Exception.ToException();
                }
                else
                {
                    return response;
                }
            }
            catch (CALVIZOConfigurationException e)
            {
                ex = e;
            }
            catch (CALVIZODataException e)
            {
                ex = e;
            }
            catch (CALVIZOTimeoutException)
            {
                // A timeout is not stored but rethrown at once. For a FooRequest expecting
                // BarResponse the message is "FooRequest/BarResponse timed out", and the inner
                // exception holds the request as indented JSON, or a null message if serialization
                // fails.
                string requestName = request.GetType().Name;
                string responseName = typeof(TResponse).Name;

                string massage = requestName + "/" + responseName + " timed out";
                string innerMassage = GetInnerMessage(request);
                throw new Exception(massage, new Exception(innerMassage));
            }
            catch (CALVIZOGeneralException e)
            {
                ex = e;
            }
            catch (Exception e)
            {
                ex = e;
            }

            // Caught and server-reported exceptions are thrown from here. Otherwise
            // default(TResponse) is returned, which is null for reference types.
            if (ex != null) throw ex;
            return default(TResponse);
        }

        // Note that to be truly async, the RemoteProxy stuff needs to be
        // ammened to support the call for true async calls and not wrapped in a task
        public Task<TResponse> GetResponseAsync<TResponse>(IRequest<TResponse> request, CancellationToken cancelToken = default(CancellationToken)) where TResponse : ixdeMex.Framework.Comms.IResponse
        {
            // Runs the blocking call on the thread pool. The token only stops the task if it is
            // cancelled before it starts; a call already running is not interrupted.
            return Task.Run(() => this.GetResponse(request), cancelToken);
        }

        public event ILauncherProxy.ConnectionStatusChangedEventHandler ConnectionStatusChanged;
        public event ILauncherProxy.ProjectNameUpdatedEventHandler ProjectNameUpdated;
        public event ILauncherProxy.ProjectConnectedUsersUpdatedEventHandler ProjectConnectedUsersUpdated;
        public event ILauncherProxy.ProjectActiveAlarmEventsUpdatedEventHandler ProjectActiveAlarmEventsUpdated;
        public event ILauncherProxy.ServerUptimeUpdatedEventHandler ServerUptimeUpdated;

        public delegate void ServerEventEventHandler(IServerEvent serverEvent);

        public event ServerEventEventHandler ServerEvent;

        /// <summary>
        /// Recomputed from the base Status on every read.
        /// </summary>
        public LauncherConnectionStatus ProxyConnectionStatus { get => GetLauncherConnectionStatus(); }

        public string GetRequiredClientVersion()
        {
            // The string response type does not meet the IResponse constraint, so this uses a
            // different GetResponse overload that takes a remote function name and arguments, not
            // the IRequest path above.
            return GetResponse<string>("GetRequiredClientVersion");
        }

        public List<LauncherProjectSummaryDTO> GetProjects(string UserID, string PasswordHash)
        {
            return GetResponse<List<LauncherProjectSummaryDTO>>("GetProjects", UserID, PasswordHash);
        }


        public void TestLogin(string UserID, string PasswordHash)
        {
            // The result is discarded; only whether the call throws matters.
            GetResponse<object>("TestLogin", UserID, PasswordHash);
        }


        public LauncherServerInfoDTO GetServerInfo(string UserID, string PasswordHash, long ProjectID)
        {
            return GetResponse<LauncherServerInfoDTO>("GetServerInfo", UserID, PasswordHash, ProjectID);
        }
        public List<ixdeMexFileInfo> GetFileList(int BlockSize)
        {
            return GetResponse<List<ixdeMexFileInfo>>("GetFileList", BlockSize);
        }
        public ixdeMexFileBlock GetFileBlock(string FileName, int BlockNumber, int BlockSize)
        {
            return GetResponse<ixdeMexFileBlock>("GetFileBlock", FileName, BlockNumber, BlockSize);
        }

        public void InitializeRelay(string projectGUID)
        {
            GetResponse<object>("InitializeRelay", projectGUID);
        }

        public void Connect(string host,
                            ProxyMode proxyMode,
                            string proxyHost,
                            string proxyUsername,
                            string proxyPassword,
                            bool synchronous = false)
        {
            // Connect does nothing unless the proxy is closed, failed or has never connected.
            if (Status != ConnectionStatus.Closed && Status != ConnectionStatus.OnError && Status != ConnectionStatus.NotStarted) return;

            // A host of "srv:9000" gives RemoteHost "srv" and port 9000; "srv" alone gives "srv"
            // with _DefaultPort.
            TCPClientSettings settings = new TCPClientSettings()
            {
                RemoteHost = ParseHost(host),
                RemotePort = ParsePort(host, _DefaultPort),
                ConnectSynchronously = synchronous
            };

            // Proxy settings are used only in Socks5 mode. A proxy host without a port
            // gets 1080.
            if (proxyMode == ProxyMode.Socks5)
            {
                // A proxyHost of "gate" gives ProxyHost "gate" and ProxyPort 1080.
                settings.ProxyServer = new ProxyServerSettings()
                {
                    ProxyHost = ParseHost(proxyHost),
                    ProxyPort = ParsePort(proxyHost, 1080),
                    UserID = proxyUsername,
                    Password = proxyPassword
                };
            }

            // Registers the assemblies whose types may be carried as payloads on this connection.
            IPayloadTypes types = new CALVIZOCompatibilityPayloadTypes()
                                            .AddAssembly(typeof(GetLauncherSmartSearchResultsCountRequest).Assembly)
                                            .AddAssembly(typeof(LauncherUserDTO).Assembly);

            base.Connect(settings, types, PayloadFormat.CustomBinary, false);
        }

        /// <summary>
        /// Cuts at the last colon: "srv:9000" and "srv:" both give "srv". Null, empty and
        /// colon-free strings come back unchanged.
        /// </summary>
        private string ParseHost(string hostString)
        {
            try
            {
                if (!String.IsNullOrEmpty(hostString) && hostString.Contains(":"))
                {
                    int colonIndex = hostString.LastIndexOf(":");
                    return hostString.Substring(0, colonIndex);
                }
            }
            catch (Exception)
            {
            }

            return hostString;
        }

        private int ParsePort(string hostString, int defaultPort)
        {
            try
            {
                if (!String.IsNullOrEmpty(hostString) && hostString.Contains(":"))
                {
                    if (!hostString.EndsWith(":"))
                    {
                        int colonIndex = hostString.LastIndexOf(":");
                        // The substring starts at the colon, which Trim removes: "srv:8080" yields
                        // 8080. Non-numeric or out-of-range text throws, which is caught, so the
                        // default is returned.
                        return Convert.ToInt32(hostString.Substring(colonIndex, hostString.Length - colonIndex).Trim(':'));
                    }
                }
            }
            catch (Exception)
            {
            }

            return defaultPort;
        }

        public void Disconnect()
        {
            // Disconnect acts only from Connected; calls in any other state, including Connecting,
            // are ignored.
            if (Status == ConnectionStatus.Connected)
            {
                base.Disconnect();
            }
        }

        private LauncherConnectionStatus GetLauncherConnectionStatus()
        {
            // One-to-one mapping. A status not listed throws NotSupportedException to whoever
            // asked, including the StatusChanged handler and ProxyConnectionStatus readers.
            switch (Status)
            {
                case ConnectionStatus.Closed:
                    return LauncherConnectionStatus.Closed;
                case ConnectionStatus.OnError:
                    return LauncherConnectionStatus.OnError;
                case ConnectionStatus.Listening:
                    return LauncherConnectionStatus.Listening;
                case ConnectionStatus.Connecting:
                    return LauncherConnectionStatus.Connecting;
                case ConnectionStatus.Connected:
                    return LauncherConnectionStatus.Connected;
                case ConnectionStatus.NotStarted:
                    return LauncherConnectionStatus.NotStarted;
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Each subscription attaches its own handler to ServerEvent and removes it when the
        /// subscription is disposed. Events not of type TEvent are skipped, and each delivered
        /// event is a fresh copy, so subscribers never share one instance.
        /// </summary>
        public IObservable<TEvent> WhenEvent<TEvent>() where TEvent : IServerEvent
        {
            return Observable.Create<TEvent>(
                obs =>
                {
                    ServerEventEventHandler handler = (param) =>
                    {
                        if (param is TEvent)
                        {
                            obs.OnNext((TEvent)param);
                        }
                    };

                    ServerEvent += handler;

                    Action release = () => ServerEvent -= handler;

                    return release;
                })
                .Select(Clone);
        }

        private T Clone<T>(T target)
        {
            // A null event passes through as default(T) without serialization.
            if (target == null) return default(T);

            var settings = new JsonSerializerSettings
            {
                ObjectCreationHandling = ObjectCreationHandling.Replace,
            };

            var serialized = JsonConvert.SerializeObject(target);
            // The copy is deserialized as T, so only members Json.NET serializes survive.
            return JsonConvert.DeserializeObject<T>(serialized, settings);
        }

        private string GetInnerMessage(object target)
        {
            try
            {
                // Used only to describe a timed-out request; a serialization failure yields null
                // rather than masking the timeout.
                return JsonConvert.SerializeObject(target, Newtonsoft.Json.Formatting.Indented);
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
