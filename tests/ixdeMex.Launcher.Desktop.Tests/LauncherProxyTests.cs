using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Threading;
using ixdeMex.GeoServer.Launcher.Comms;
using ixdeMex.Launcher.Services;
using Xunit;

namespace ixdeMex.Launcher.Desktop.Tests
{
    public class LauncherProxyTests : IClassFixture<GeoServerFixture>
    {
        private readonly GeoServerFixture _fixture;

        public LauncherProxyTests(GeoServerFixture fixture)
        {
            _fixture = fixture;
        }

        [Fact]
        public void Connect_ReportsEachStatusAndConnectsAgainOnceClosed()
        {
            ILauncherProxy proxy = new LauncherProxy(_fixture.Port);
            var statuses = new ConcurrentQueue<LauncherConnectionStatus>();
            proxy.ConnectionStatusChanged += x => statuses.Enqueue(x);
            try
            {
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);
                Assert.Equal(LauncherConnectionStatus.Connected, proxy.ProxyConnectionStatus);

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
        public void PushedEvents_ReachTheProxyEvents()
        {
            ILauncherProxy proxy = new LauncherProxy(_fixture.Port);
            var name = new EventValue<string>();
            var users = new EventValue<int>();
            var alarms = new EventValue<int>();
            proxy.ProjectNameUpdated += x => name.Set(x);
            proxy.ProjectConnectedUsersUpdated += x => users.Set(x.Count);
            proxy.ProjectActiveAlarmEventsUpdated += x => alarms.Set(x.Count);
            try
            {
                proxy.Connect("127.0.0.1", ProxyMode.Disabled, null, null, null, synchronous: true);
                // Asking for a project's info binds the connection to that project's events
                // (the uptime event is in LauncherViewModelTests).
                proxy.GetServerInfo(null, null, 2);

                Assert.Equal("Tunnel North Portal", name.Wait());
                Assert.Equal(1, users.Wait());
                Assert.Equal(1, alarms.Wait());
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

                // A lost connection is reported, not answered with null.
                proxy.Disconnect();
                Assert.ThrowsAny<Exception>(() => proxy.GetResponse(new GetLauncherSmartSearchSummariesRequest(1)));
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
