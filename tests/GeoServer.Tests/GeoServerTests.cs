using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.GeoServer.Launcher.Comms;
using Xunit;

namespace GeoServer.Tests
{
    /// <summary>The stand-in, started once on a free loopback port with a fast uptime timer.</summary>
    public sealed class StandInFixture : IDisposable
    {
        public StandInFixture()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            DataFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            Server = GeoServerStandIn.FromDataFile(Path.Combine(DataFolder, "GeoServer.xml"), TimeSpan.FromMilliseconds(100));
            Server.Start(Port);
        }

        public int Port { get; }
        public string DataFolder { get; }
        public GeoServerStandIn Server { get; }

        public void Dispose() => Server.Stop();
    }

    /// <summary>A client as the launcher's proxy makes one: 010's CALVIZOClientBase, calls by name, events by name.</summary>
    public class TestClient : CALVIZOClientBase
    {
        public delegate void NameHandler(string name);
        public delegate void UptimeHandler(long seconds);

        public event NameHandler ProjectNameUpdated;
        public event UptimeHandler ServerUptimeUpdated;

        public TestClient(int port)
        {
            var types = new CALVIZOCompatibilityPayloadTypes()
                            .AddAssembly(typeof(GetLauncherSmartSearchResultsCountRequest).Assembly)
                            .AddAssembly(typeof(LauncherUserDTO).Assembly);
            Connect(new TCPClientSettings { RemoteHost = "127.0.0.1", RemotePort = port, ConnectSynchronously = true }, types, PayloadFormat.CustomBinary, false);
        }

        public T Call<T>(string name, params object[] args) => GetResponse<T>(name, args);

        public TResponse Request<TResponse>(IRequest<TResponse> request) where TResponse : IResponse =>
            CallRemoteFuntion<TResponse>("GetResponse", request);
    }

    public class GeoServerTests : IClassFixture<StandInFixture>
    {
        private const string AdminHash = "tp505sNU5JASg6SXAv3+uQ==";    // geo-admin
        private const string SurveyorHash = "9/HeQ9R+quyuYk/UeH7T0g==";  // survey-2024
        private readonly StandInFixture _fixture;

        public GeoServerTests(StandInFixture fixture)
        {
            _fixture = fixture;
        }

        private TestClient Connect() => new TestClient(_fixture.Port);

        [Fact]
        public void TestLogin_AcceptsTheStoredHashAndRefusesAnother()
        {
            var client = Connect();
            try
            {
                Assert.Equal(AdminHash, Hashing.HashPassword("geo-admin"));
                client.Call<object>("TestLogin", "admin", AdminHash);
                var refused = Assert.ThrowsAny<Exception>(() => client.Call<object>("TestLogin", "admin", Hashing.HashPassword("wrong")));
                Assert.Contains("Invalid user name or password", refused.Message);
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void GetProjects_ListsTheProjectsTheUserMaySee()
        {
            var client = Connect();
            try
            {
                var surveyor = client.Call<List<LauncherProjectSummaryDTO>>("GetProjects", "surveyor", SurveyorHash);
                var admin = client.Call<List<LauncherProjectSummaryDTO>>("GetProjects", "admin", AdminHash);

                Assert.Equal(new[] { "1:Harbour Quay Wall" }, surveyor.Select(x => $"{x.ID}:{x.Name}"));
                Assert.Equal(new long[] { 1, 2 }, admin.Select(x => x.ID));
                Assert.ThrowsAny<Exception>(() => client.Call<List<LauncherProjectSummaryDTO>>("GetProjects", "surveyor", AdminHash));
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void GetServerInfo_ReportsTheProjectFromTheData()
        {
            var client = Connect();
            try
            {
                var info = client.Call<LauncherServerInfoDTO>("GetServerInfo", "surveyor", SurveyorHash, 1L);

                Assert.Equal("7.2.1.0", info.ServerSoftwareVersion);
                Assert.Equal(new Version(6, 8, 0, 1), new Version(info.RequiredClientVersion));
                Assert.InRange(info.ServerUptimeSeconds, 0, 600);
                Assert.Equal("Harbour Quay Wall", info.ProjectDetails.ProjectName);
                Assert.Equal(new[] { "surveyor:Tomas Berg", "viewer:Mia Okafor" }, info.ProjectDetails.ConnectedUsers.Select(x => $"{x.UserName}:{x.FirstName} {x.LastName}"));
                Assert.Equal(new[] { 2, 1 }, info.ProjectDetails.ActiveAlarmEvents.Select(x => x.Level));
                // The surveyor may not see project 2.
                Assert.ThrowsAny<Exception>(() => client.Call<LauncherServerInfoDTO>("GetServerInfo", "surveyor", SurveyorHash, 2L));
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void ClientVersion_BlocksReassembleEachFileAndMatchItsHash()
        {
            const int blockSize = 50;
            var client = Connect();
            try
            {
                Assert.Equal("6.8.0.1", client.Call<string>("GetRequiredClientVersion"));
                var files = client.Call<List<ixdeMexFileInfo>>("GetFileList", blockSize);

                Assert.Equal(new[] { "GeoExplorer.exe", "GeoExplorer.exe.config" }, files.Select(x => x.FileName));
                foreach (var file in files)
                {
                    var bytes = new List<byte>();
                    for (var n = 1; n <= file.BlockCount; n++)
                    {
                        var block = client.Call<ixdeMexFileBlock>("GetFileBlock", file.FileName, n, blockSize);
                        Assert.Equal(n, block.BlockIndex);
                        bytes.AddRange(block.BlockData);
                    }
                    Assert.True(file.BlockCount > 1);
                    Assert.Equal(File.ReadAllBytes(Path.Combine(_fixture.DataFolder, "Client", file.FileName)), bytes);
                    Assert.Equal(file.Hash, GeoServerStandIn.ComputeHash(bytes.ToArray()));
                }
                Assert.ThrowsAny<Exception>(() => client.Call<ixdeMexFileBlock>("GetFileBlock", files[0].FileName, files[0].BlockCount + 1, blockSize));
                Assert.ThrowsAny<Exception>(() => client.Call<ixdeMexFileBlock>("GetFileBlock", "../GeoServer.xml", 1, blockSize));
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void InitializeRelay_RefusesAnUnknownGuid()
        {
            var client = Connect();
            try
            {
                client.Call<object>("InitializeRelay", "a83d51f2-7c60-4b19-8e2a-c5d4e3f2a1b0");
                Assert.ThrowsAny<Exception>(() => client.Call<object>("InitializeRelay", Guid.NewGuid().ToString()));
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void SmartSearchRequests_AnswerFromTheData()
        {
            var client = Connect();
            try
            {
                var summaries = client.Request(new GetLauncherSmartSearchSummariesRequest(1));
                var count = client.Request(new GetLauncherSmartSearchResultsCountRequest(101, "Sensors"));
                var unknown = client.Request(new GetLauncherSmartSearchResultsCountRequest(999, "Sensors"));

                Assert.Equal(new[] { "101:Tilt sensors", "102:Sensors in alarm" }, summaries.Summaries.Select(x => $"{x.ID}:{x.Name}"));
                Assert.Equal(3, count.Count);
                Assert.NotNull(unknown.Exception);
            }
            finally { client.Disconnect(); }
        }

        [Fact]
        public void PushedEvents_ReachTheClient()
        {
            var client = Connect();
            try
            {
                var name = new TaskCompletionSourceSlim<string>();
                var uptime = new TaskCompletionSourceSlim<long>();
                client.ProjectNameUpdated += x => name.Set(x);
                client.ServerUptimeUpdated += x => uptime.Set(x);

                client.Call<LauncherServerInfoDTO>("GetServerInfo", null, null, 2L);

                Assert.Equal("Tunnel North Portal", name.Wait());
                Assert.InRange(uptime.Wait(), 0, 600);
            }
            finally { client.Disconnect(); }
        }

        private sealed class TaskCompletionSourceSlim<T>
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
