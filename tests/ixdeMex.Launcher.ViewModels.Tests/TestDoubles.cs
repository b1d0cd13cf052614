/*
 * Holds test doubles and helpers shared by the launcher view model tests. Wait polls a condition
 * while background work finishes. TestSchedulers keeps main-thread work on the calling thread but
 * sends background work to the task pool. TempDatabase gives each test a fresh SQLite file behind
 * the real ServerService. The remaining classes stand in for live connections, the program
 * launcher and a project-listing server, and members a test is not expected to reach throw
 * NotSupportedException, so reaching one fails that test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Threading.Tasks;
using ixdeMex.Framework.Core.Data;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using Xunit;

namespace ixdeMex.Launcher.ViewModels.Tests
{
    // Tests run one at a time: LinksManagerViewModel reads Links.xml from the current directory.
    internal static class Wait
    {
        /// <summary>
        /// Checks the condition up to 500 times, 10 ms apart, about 5 seconds in all. It then
        /// checks once more and fails the test with a message if the condition is still false.
        /// </summary>
        public static async Task Until(Func<bool> condition)
        {
            for (var i = 0; i < 500 && !condition(); i++)
            {
                await Task.Delay(10);
            }
            Assert.True(condition(), "condition not met within 5 s");
        }
    }

    /// <summary>
    /// Runs main-thread work at once on the calling thread (the WPF dispatcher's place).
    /// </summary>
    internal sealed class TestSchedulers : ISchedulerProvider
    {
        /// <summary>
        /// Immediate scheduling runs main-thread work inside the call that schedules it, so its
        /// changes are visible as soon as that call returns.
        /// </summary>
        public IScheduler MainThread => ImmediateScheduler.Instance;
        /// <summary>
        /// Background work runs on task-pool threads, which is why tests wait with Wait.Until for
        /// results that come back from it.
        /// </summary>
        public IScheduler Background => TaskPoolScheduler.Default;
    }

    /// <summary>
    /// A temporary GeoExplorer.db served by the real ServerService.
    /// </summary>
    internal sealed class TempDatabase : IDisposable
    {
        /// <summary>
        /// A folder named with a new GUID keeps each database apart from any other.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "launcher-vm-" + Guid.NewGuid().ToString("N"));

        public TempDatabase()
        {
            Servers = new ServerService(new SQLiteLegacySettingsSessionFactory(Path.Combine(_folder, "GeoExplorer.db")));
        }

        public ServerService Servers { get; }

        public void Dispose()
        {
            // An IOException while deleting is ignored, including a folder that was never created,
            // so cleanup does not fail a test.
            try { Directory.Delete(_folder, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// A server connection that never connects: the server list needs no server.
    /// </summary>
    internal sealed class OfflineProjectService : ILiveProjectService
    {
        /// <summary>
        /// These streams never emit or complete, so the launcher never receives a name, alarms,
        /// users, uptime or connection change.
        /// </summary>
        public IObservable<string> WhenProjectNameUpdated => Observable.Never<string>();
        public IObservable<List<LauncherAlarmInfoDTO>> WhenActiveAlarmsUpdated => Observable.Never<List<LauncherAlarmInfoDTO>>();
        public IObservable<List<LauncherUserDTO>> WhenConnectedUsersUpdated => Observable.Never<List<LauncherUserDTO>>();
        public IObservable<long> WhenServerUptimeUpdated => Observable.Never<long>();
        public IObservable<bool> WhenIsConnectedUpdated => Observable.Never<bool>();
        public void Connect(string host, ProxyMode proxyMode, string proxyHost, string proxyUsername, string proxyPassword) { }
        public void Disconnect() { }
        public Task<LauncherServerInfoDTO> InitializeProjectAsync(Server server) => throw new NotSupportedException();
        public Task TestLoginAsync(string username, string passwordHash) => throw new NotSupportedException();
        public Task<bool> HasRequiredVersionAsync(string version) => throw new NotSupportedException();
        public Task<string> EnsureVersionAndGetExePathAsync(IProgress<ProgressPercent> progress) => throw new NotSupportedException();
    }

    internal sealed class NoLauncher : ILauncherService
    {
        public void Launch(string exePath, string username, string passwordHash, Server server, Version version) => throw new NotSupportedException();
    }

    /// <summary>
    /// Answers GetProjects with a fixed list and keeps the server it was asked with.
    /// </summary>
    internal sealed class ListingServerService : ILiveServerService
    {
        private readonly LauncherProjectSummaryDTO[] _projects;

        /// <summary>
        /// The same array is returned to every call, and AskedWith holds the Server from the most
        /// recent GetProjectsAsync call.
        /// </summary>
        public ListingServerService(params LauncherProjectSummaryDTO[] projects) { _projects = projects; }

        public Server AskedWith { get; private set; }

        public Task<IEnumerable<LauncherProjectSummaryDTO>> GetProjectsAsync(Server server)
        {
            AskedWith = server;
            return Task.FromResult<IEnumerable<LauncherProjectSummaryDTO>>(_projects);
        }

        public Task<IEnumerable<LauncherProjectSummaryDTO>> GetProjectsAsync(Project project) => throw new NotSupportedException();
    }
}
