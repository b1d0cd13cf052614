using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using GeoServer;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.Launcher.Comms;
using ixdeMex.Launcher.Services;
using Xunit;

namespace ixdeMex.Launcher.Desktop.Tests
{
    /// <summary>The GeoServer stand-in on a free loopback port, pushing uptime every 100 ms.</summary>
    public sealed class GeoServerFixture : IDisposable
    {
        public GeoServerFixture()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            var dataFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "GeoServer.xml");
            Server = GeoServerStandIn.FromDataFile(dataFile, TimeSpan.FromMilliseconds(100));
            Server.Start(Port);
        }

        public int Port { get; }
        public GeoServerStandIn Server { get; }

        public void Dispose() => Server.Stop();
    }

    public class LauncherProxyTests : IClassFixture<GeoServerFixture>
    {
        private const string SurveyorHash = "9/HeQ9R+quyuYk/UeH7T0g==";  // survey-2024
        private readonly GeoServerFixture _fixture;

        public LauncherProxyTests(GeoServerFixture fixture)
        {
            _fixture = fixture;
        }

        [Fact]
        public void Connect_ReportsTheStatusAndAnswersServerInfo()
        {
            ILauncherProxy proxy = new LauncherProxy(_fixture.Port);
            var statuses = new ConcurrentQueue<LauncherConnectionStatus>();
            proxy.ConnectionStatusChanged += x => statuses.Enqueue(x);
            try
            {
                // No port in the host: the default port given to the proxy.
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);
                Assert.Equal(LauncherConnectionStatus.Connected, proxy.ProxyConnectionStatus);

                var info = proxy.GetServerInfo("surveyor", SurveyorHash, 1);
                Assert.Equal("Harbour Quay Wall", info.ProjectDetails.ProjectName);

                proxy.Disconnect();
                Assert.Equal(LauncherConnectionStatus.Closed, proxy.ProxyConnectionStatus);
                Assert.Equal(new[] { LauncherConnectionStatus.Connecting, LauncherConnectionStatus.Connected, LauncherConnectionStatus.Closed }, statuses.ToArray());

                // A closed proxy connects again.
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);
                Assert.Equal("6.8.0.1", proxy.GetRequiredClientVersion());
            }
            finally { proxy.Disconnect(); }
        }

        [Fact]
        public void Connect_TakesThePortFromTheHost()
        {
            ILauncherProxy proxy = new LauncherProxy(1);
            try
            {
                proxy.Connect($"127.0.0.1:{_fixture.Port}", ProxyMode.Disabled, null, null, null, synchronous: true);

                Assert.Equal(LauncherConnectionStatus.Connected, proxy.ProxyConnectionStatus);
            }
            finally { proxy.Disconnect(); }
        }

        [Fact]
        public void PushedEvents_ReachTheProxyEvents()
        {
            ILauncherProxy proxy = new LauncherProxy(_fixture.Port);
            var name = new EventValue<string>();
            var uptime = new EventValue<long>();
            var users = new EventValue<int>();
            proxy.ProjectNameUpdated += x => name.Set(x);
            proxy.ServerUptimeUpdated += x => uptime.Set(x);
            proxy.ProjectConnectedUsersUpdated += x => users.Set(x.Count);
            try
            {
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);
                // Asking for a project's info binds the connection to that project's events.
                proxy.GetServerInfo(null, null, 2);

                Assert.Equal("Tunnel North Portal", name.Wait());
                Assert.Equal(1, users.Wait());
                Assert.InRange(uptime.Wait(), 0, 600);
            }
            finally { proxy.Disconnect(); }
        }

        [Fact]
        public void GetResponse_ReturnsTheResponseOrThrowsItsException()
        {
            var proxy = new LauncherProxy(_fixture.Port);
            try
            {
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);

                var summaries = proxy.GetResponse(new GetLauncherSmartSearchSummariesRequest(1));
                Assert.Equal(new[] { "Tilt sensors", "Sensors in alarm" }, summaries.Summaries.Select(x => x.Name));

                Assert.ThrowsAny<Exception>(() => proxy.GetResponse(new GetLauncherSmartSearchResultsCountRequest(999, "Sensors")));
            }
            finally { proxy.Disconnect(); }
        }

        private sealed class EventValue<T>
        {
            private readonly ManualResetEventSlim _set = new ManualResetEventSlim();
            private T _value;

            public void Set(T value)
            {
                if (_set.IsSet) return;
                _value = value;
                _set.Set();
            }

            public T Wait()
            {
                Assert.True(_set.Wait(TimeSpan.FromSeconds(5)), "no event within 5 s");
                return _value;
            }
        }
    }
}
