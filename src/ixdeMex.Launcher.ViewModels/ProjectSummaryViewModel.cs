/*
 * Shows one saved project as a summary card. The constructor copies fixed fields from the Project
 * model. LoadAsync then watches the live connection, and each time it reports connected,
 * UpdateProjectInfoAsync fetches server info to fill in the version, uptime, connected users and
 * alarm groups. LoadCommand is enabled only until IsLoaded turns true, and LaunchCommand only
 * while IsConnected is true. While connected, a one-second ticker rebuilds the uptime text from
 * the last fetched seconds and the local time they were fetched. Every subscription and command is
 * tied to this view model's disposal through DisposeWith.
 */
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Linq;
using System.Threading.Tasks;
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using DynamicData;
using DynamicData.Binding;

namespace ixdeMex.Launcher.ViewModels
{
    /// <summary>
    /// Class ProjectSummaryViewModel.
    /// </summary>
    /// <seealso cref="NavigationViewModel" />
    public class ProjectSummaryViewModel : NavigationViewModel
    {
        private readonly IProjectsService _ProjectsService;
        private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
        private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;
        private bool _IsLoaded;

        private bool _IsConnected;
        private string _ServerVersion;
        private bool _HasRequiredVersion;
        /// <summary>
        /// Uptime in seconds as the server reported it at the last fetch. It does not advance
        /// between fetches; the ticker combines it with ServerUptimeLastUpdated.
        /// </summary>
        private long _ServerUptimeSeconds;
        private string _ServerUptime;
        /// <summary>
        /// Stays at MinValue until the first successful server info fetch stamps it with
        /// DateTime.Now.
        /// </summary>
        private DateTime _ServerUptimeLastUpdated = DateTime.MinValue;
        private string _UserDetails;
        private string _AlarmEventMaxColor;
        private int _AlarmEventCount;
        /// <summary>
        /// Refilled through PopulateInto on every server info fetch, so its contents reflect the
        /// most recent connected-user list.
        /// </summary>
        public ObservableCollectionExtended<ProjectUserSummaryViewModel> Users { get; private set; } = new ObservableCollectionExtended<ProjectUserSummaryViewModel>();
        /// <summary>
        /// Holds one entry per alarm Level, refilled on every fetch and ordered by ascending Level
        /// key.
        /// </summary>
        public ObservableCollectionExtended<ProjectAlarmEventSummaryViewModel> AlarmEvents { get; private set; } = new ObservableCollectionExtended<ProjectAlarmEventSummaryViewModel>();

        public ProjectSummaryViewModel(IProjectsService projectService, ILiveProjectProxyManager liveProjectServiceManager, System.Reactive.ISchedulerProvider schedulerProvider,  Project model)
        {
            _ProjectsService = projectService;
            this._LiveProjectServiceManager = liveProjectServiceManager;
            this._SchedulerProvider = schedulerProvider;

            this.Model = model;
            this.Name = model.Name;
            this.Host = model.Host;
            this.Order = model.Order;
            // A project without a folder gets FolderID 0.
            this.FolderID = model.Folder == null ? 0 : model.Folder.ID;

            // Enabled only while IsLoaded is false. LoadAsync sets IsLoaded after subscribing, so
            // a completed load disables the command.
            this.LoadCommand = this.CreateCommand(this.LoadAsync, this.WhenValueChanged(x => x.IsLoaded).Select(x => !x)).DisposeWith(this);
            // Launch is only possible while the live connection reports Connected.
            this.LaunchCommand = this.CreateCommand(this.LaunchAsync, this.WhenValueChanged(x => x.IsConnected)).DisposeWith(this);

            this.EditCommand = this.CreateCommand(() => this.Navigate<ProjectSettingsPageViewModel, Project>(NavigationType.Dialog, Model)).DisposeWith(this);
            this.DeleteCommand = this.CreateCommand(() => this.DeleteProjectAsync()).DisposeWith(this);

            // When IsConnected turns true, Switch moves to a timer that emits at once (StartWith
            // 0) and then every second. When it turns false, Switch moves to an empty sequence and
            // the ticking stops. Results are moved to the main thread because ServerUptime is a
            // bound property.
            this.WhenValueChanged(x => x.IsConnected)
                .Select(isActive => isActive ? Observable.Interval(TimeSpan.FromSeconds(1)).StartWith(0L) : Observable.Empty<long>())
                .Switch()
                .ObserveOn(schedulerProvider.MainThread)
                .Select(_ => Formatters.Age(this.ServerUptimeLastUpdated, this.ServerUptimeSeconds))
                .Subscribe(x => this.ServerUptime = x)
                .DisposeWith(this);

            this.WhenValueChanged(x => x.Notification)
                .Where(x => x != null)
                .Subscribe(x => { })
                .DisposeWith(this);
        }

        public IObservableCommand LoadCommand { get; private set; }
        public IObservableCommand LaunchCommand { get; private set; }
        public IObservableCommand EditCommand { get; private set; }
        public IObservableCommand DeleteCommand { get; private set; }

        public Project Model { get; private set; }
        public string Name { get; private set; }
        public string Host { get; private set; }
        public int Order { get; private set; }
        public long FolderID { get; private set; }

        public bool IsLoaded
        {
            get => _IsLoaded;
            private set => this.SetValue(ref _IsLoaded, value);
        }

        public bool IsConnected
        {
            get => _IsConnected;
            private set => this.SetValue(ref _IsConnected, value);
        }

        public string ServerVersion
        {
            get => _ServerVersion;
            private set => this.SetValue(ref _ServerVersion, value);
        }

        public bool HasRequiredVersion
        {
            get => _HasRequiredVersion;
            private set => this.SetValue(ref _HasRequiredVersion, value);
        }

        public DateTime ServerUptimeLastUpdated
        {
            get => _ServerUptimeLastUpdated;
            private set => this.SetValue(ref _ServerUptimeLastUpdated, value);
        }

        public long ServerUptimeSeconds
        {
            get => _ServerUptimeSeconds;
            private set => this.SetValue(ref this._ServerUptimeSeconds, value);
        }

        public string ServerUptime
        {
            get => _ServerUptime;
            private set => this.SetValue(ref this._ServerUptime, value);
        }

        public string UserDetails
        {
            get => _UserDetails;
            set => this.SetValue(ref this._UserDetails, value);
        }

        public string AlarmEventMaxColor
        {
            get => this._AlarmEventMaxColor;
            private set => this.SetValue(ref this._AlarmEventMaxColor, value);
        }

        public int AlarmEventCount
        {
            get => this._AlarmEventCount;
            private set => this.SetValue(ref this._AlarmEventCount, value);
        }

        private bool _IsUpgrading = false;

        public bool IsUpgrading
        {
            get => this._IsUpgrading;
            private set => this.SetValue(ref this._IsUpgrading, value);
        }

        private double _UpgradePercent = 0;
        public double UpgradePercent
        {
            get => this._UpgradePercent;
            private set => this.SetValue(ref this._UpgradePercent, value);
        }

        private async Task LoadAsync()
        {
            // Each connection status is mapped to a bool and pushed into IsConnected on the main
            // thread. Only true values go on to fetch server info, so every reconnect triggers a
            // refresh. Exceptions from the fetch go through SelectManyWrapException and
            // NotifyOnException on this view model.
            var liveProject = await this._LiveProjectServiceManager.GetLiveProjectAsync(this.Model.ID);

            liveProject.ObserveConnectionStatus
                .Select(x => x == LauncherConnectionStatus.Connected)
                .ObserveOn(this._SchedulerProvider.MainThread)
                .Do(x => this.IsConnected = x)
                .Where(x=> x)
                .SelectManyWrapException(__ => this.UpdateProjectInfoAsync(liveProject))
                .NotifyOnException(this)
                .Subscribe()
                .DisposeWith(this);

            // Set only after the subscription exists. If GetLiveProjectAsync throws, IsLoaded
            // stays false and LoadCommand stays enabled.
            this.IsLoaded = true;
        }

        private async Task LaunchAsync()
        {
            var liveProject = await this._LiveProjectServiceManager.GetLiveProjectAsync(this.Model.ID);

            var username = this.Model.Username;
            var passwordHash = this.Model.PasswordHash;

            // Runs before the try block. If the login test throws, LaunchAsync on the proxy is
            // never called and IsUpgrading is left untouched.
            await liveProject.TestLoginAsync(username, passwordHash);

            try
            {
                // Progress<T> posts its callback to the synchronization context captured here.
                // IsUpgrading therefore becomes true only when the first progress report arrives.
                var progress = new Progress<ProgressPercent>(x =>
                {
                    this.IsUpgrading = true;
                    this.UpgradePercent = x.Percent;
                });
                await liveProject.LaunchAsync(progress);
            }
            finally
            {
                // Resets the upgrade flag whether the launch succeeds or throws.
                this.IsUpgrading = false;
            }
            
        }

        private async Task DeleteProjectAsync()
        {
            await this._ProjectsService.DeleteProjectAsync(this.Model);
        }

        /// <summary>
        /// Uses the project's stored username, password hash and project GUID as the credentials
        /// for the server query.
        /// </summary>
        private async Task UpdateProjectInfoAsync(ILiveProjectProxy liveProject)
        {
            var userName = this.Model.Username;
            var passwordHash = this.Model.PasswordHash;
            var guid = this.Model.ProjectID;

            var serverInfo = await liveProject.GetServerInfoAsync(userName, passwordHash, guid);
            this.ServerVersion = serverInfo.ServerSoftwareVersion;
            // Local fetch time; the uptime ticker counts forward from here using
            // ServerUptimeSeconds.
            this.ServerUptimeLastUpdated = DateTime.Now;
            this.ServerUptimeSeconds = serverInfo.ServerUptimeSeconds;

            serverInfo.ProjectDetails.ConnectedUsers.Select(x => new ProjectUserSummaryViewModel(x)).PopulateInto(this.Users);
            // Names are joined with a bare comma, so two users with names X and Y give "X,Y". An
            // empty list shows the fixed text instead.
            if (this.Users.Count > 0)
            {
                this.UserDetails = string.Join(",", this.Users.Select(x => x.Name));
            }
            else
            {
                this.UserDetails = "No connected users";
            }

            // Events are grouped by Level, and the groups are sorted by ascending Level key,
            // giving one summary per distinct level.
            serverInfo.ProjectDetails.ActiveAlarmEvents
                .GroupBy(x => x.Level)
                .OrderBy(x => x.Key)
                .Select(x => new ProjectAlarmEventSummaryViewModel(x))
                .PopulateInto(this.AlarmEvents);

            // Takes the Color of the first group, which is the one with the lowest Level key. It
            // is null when there are no active alarm events.
            this.AlarmEventMaxColor = this.AlarmEvents.Select(x => x.Color).FirstOrDefault();
            // Counts the individual events, not the level groups. For example, three events at one
            // level give AlarmEventCount 3 but a single AlarmEvents entry.
            this.AlarmEventCount = serverInfo.ProjectDetails.ActiveAlarmEvents.Count;
        }
    }
}
