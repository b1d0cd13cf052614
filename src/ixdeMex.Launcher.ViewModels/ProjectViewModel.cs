/*
 * Represents one saved server entry in the launcher: it connects to that server through the live
 * project service and mirrors the service's streams onto bindable properties on the main thread.
 * Those streams cover connection state, project name, active alarms, connected users and uptime.
 * The Connect command can run once; the service then reports the connection, and OnConnected loads
 * the version details and project details that the Login command needs. Login saves this server as
 * the default, works out the user name and password hash for the authentication mode, tests them,
 * makes sure a client of the required version is present, and launches it. Every subscription and
 * command is disposed with the view model, and disposal also disconnects the project service.
 */
using ixdeMex.Framework.Comms;
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using DynamicData.Binding;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reactive;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Threading.Tasks;

namespace ixdeMex.Launcher.ViewModels
{
    /// <summary>
    /// Implements INameID so the instance itself can be passed as the argument to the settings
    /// dialog and to the delete navigation.
    /// </summary>
    public class ProjectViewModel : NavigationViewModel, INameID
    {
        private readonly IServerService _serverService;
        private readonly ILauncherService _launcherService;
        private readonly ILiveProjectService _projectService;
        /// <summary>
        /// The persisted server record: ID, Host, authentication mode and stored credentials are
        /// read from it, and name changes are written back into it before saving.
        /// </summary>
        private readonly Server _model;
        #region private fields
        /// <summary>
        /// DateTime.MinValue marks that no uptime has been received since construction or since the
        /// last disconnect.
        /// </summary>
        private DateTime _ServerUptimeLastUpdated = DateTime.MinValue;
        /// <summary>
        /// Set only by ConnectAsync and never cleared here, so the Connect command can run at most
        /// once per instance.
        /// </summary>
        private bool _HasInitialized;
        private bool _IsActive;
        private string _Name;
        private string _Username;
        private string _Password;
        private bool _IsConnected;
        private string _RequiredVersion;
        private bool _HasRequiredVersion;
        private string _ServerVersion;
        private string _ServerUptime;
        private long _ServerUptimeSeconds;
        private List<AlarmEventViewModel> _AlarmEvents;
        private string _AlarmColor;
        private List<UserViewModel> _Users;
        private bool _IsDefault;
        #endregion
        /// <summary>
        /// The scheduler provider is only used to move stream values onto its MainThread scheduler,
        /// so it is checked for null but not stored.
        /// </summary>
        public ProjectViewModel(IServerService serverService,
                                ILauncherService launcherService,
                                ILiveProjectService projectService,
                                ISchedulerProvider schedulerProvider,
                                Server model)
        {
            this._serverService = serverService ?? throw new ArgumentNullException(nameof(serverService));
            this._launcherService = launcherService ?? throw new ArgumentNullException(nameof(launcherService));
            this._projectService = projectService ?? throw new ArgumentNullException(nameof(projectService));
            this._model = model ?? throw new ArgumentNullException(nameof(model));
            if (schedulerProvider is null) {
                throw new ArgumentNullException(nameof(schedulerProvider));
            }

            this.Name = model.Name;
            this.IsDefault = model.Default;

            // Gives the initial text for the user name box: the saved user name, a sign-in label
            // for Active Directory, or null when the user must type it.
            this.Username = GetUserName(model);

            #region Commands
            // WhenValueChanged emits the current value on subscription, so the command starts
            // enabled (HasInitialized false) and turns off once ConnectAsync sets the flag.
            this.ConnectCommand = this.CreateCommand(this.ConnectAsync,
                                                     this.WhenValueChanged(x => x.HasInitialized)
                                                         .Select(x => !x))
                                      .DisposeWith(this);

            // CanLogin is re-evaluated only when connection state, user name or password change;
            // the authentication mode and saved-credentials flag are read from the model at that
            // moment.
            this.LoginCommand = this.CreateCommand(this.LoginAsync,
                                                   this.WhenAnyPropertyChanged(x => x.IsConnected,
                                                                               x => x.Username,
                                                                               x => x.Password)
                                                       .Select(_ => this.CanLogin()))
                                    .DisposeWith(this);

            this.EditCommand = this.CreateCommand(() =>
                                                  {
                                                      this.Navigate<ServerSettingsPageViewModel,
                                                                    INameID>(NavigationType.Dialog, this);
                                                  }).DisposeWith(this);

            // The delete action removes the server by ID through the constructor's serverService
            // argument, and Labels.Project names the item type for the dialog.
            this.DeleteCommand = this.CreateCommand(() => this.NavigateDelete(NavigationType.Dialog,
                                                                              new[] { this },
                                                                              x => serverService.DeleteServerAsync(x
                                                                                  .ID),
                                                                              Labels.Project))
                                     .DisposeWith(this);
            #endregion

            // Each true value runs OnConnected again, which reloads all server details; each false
            // value clears them.
            projectService.WhenIsConnectedUpdated
                          .ObserveOn(schedulerProvider.MainThread)
                          .Subscribe(isConnected =>
                          {
                              if (isConnected) {
                                  this.OnConnected();
                              }
                              else {
                                  this.OnDisconnected();
                              }
                          })
                          .DisposeWith(this);

            projectService.WhenProjectNameUpdated
                          .ObserveOn(schedulerProvider.MainThread)
                          .Subscribe(x => this.Name = x)
                          .DisposeWith(this);

            // The alarm view models are built before ObserveOn, on whatever thread the service
            // emits from, so only the assignment happens on the main thread.
            projectService.WhenActiveAlarmsUpdated
                          .Select(x => this.CreateAlarmEvents(x))
                          .ObserveOn(schedulerProvider.MainThread)
                          .Subscribe(x => this.AlarmEvents = x)
                          .DisposeWith(this);

            projectService.WhenConnectedUsersUpdated
                          .Select(x => this.CreateUsers(x))
                          .ObserveOn(schedulerProvider.MainThread)
                          .Subscribe(x => this.Users = x)
                          .DisposeWith(this);

            projectService.WhenServerUptimeUpdated
                          .ObserveOn(schedulerProvider.MainThread)
                          .Subscribe(x => this.ServerUptimeSeconds = x)
                          .DisposeWith(this);

            // Skip(1) drops the value emitted at subscription, so the timestamp records only real
            // uptime updates, which the once-per-second Formatters.Age display uses as the
            // reference time.
            this.WhenPropertyValueChanged(x => x.ServerUptimeSeconds)
                .Skip(1)
                .Subscribe(x => this.ServerUptimeLastUpdated = DateTime.Now)
                .DisposeWith(this);

            // update for ui
            this.WhenPropertyValueChanged(x => x.IsActive)
                .Select(isActive => isActive
                                        ? Observable.Interval(TimeSpan.FromSeconds(1))
                                                    .StartWith(0L)
                                        : Observable.Empty<long>())
                .Switch()
                .ObserveOn(schedulerProvider.MainThread)
                .Select(_ => Formatters.Age(this.ServerUptimeLastUpdated,
                                            this.ServerUptimeSeconds))
                .Subscribe(x => this.ServerUptime = x)
                .DisposeWith(this);

            // Skip(1) ignores the constructor's initial name; every later name, from the service
            // or from OnConnected, starts a save without awaiting it, so saves for quick
            // successive names may overlap.
            this.WhenPropertyValueChanged(x => x.Name)
                .Skip(1)
                .Select(x => this.SaveServerNameAsync(x))
                .Subscribe()
                .DisposeWith(this);

            // CreateAlarmEvents sorts by Level ascending, so the color comes from the lowest
            // Level; a null or empty list gives a null color.
            this.WhenPropertyValueChanged(x => x.AlarmEvents)
                .Select(x => x?.Select(y => y.Color)
                                .FirstOrDefault())
                .Subscribe(x => this.AlarmColor = x)
                .DisposeWith(this);

            // Only in Active Directory mode is the label refreshed every 5 seconds, so it follows
            // the current Windows account; other modes take the user name from the model or from
            // typing.
            if (model.Authentication is CredentialsAuthenticationMode.ActiveDirectory) {
                Observable.Interval(TimeSpan.FromSeconds(5))
                          .ObserveOn(schedulerProvider.MainThread)
                          .Do(_ =>
                          {
                              this.Username = this.GetUserName(model);
                          })
                          .Subscribe()
                          .DisposeWith(this);
            }

            // Registered last, so disposing the view model also disconnects the project service
            // this instance connected.
            Disposable.Create(() =>
                      {
                          this._projectService.Disconnect();
                      })
                      .DisposeWith(this);
        }

        #region commands
        public IObservableCommand ConnectCommand { get; private set; }

        public IObservableCommand LoginCommand { get; private set; }

        public IObservableCommand EditCommand { get; private set; }

        public IObservableCommand DeleteCommand { get; private set; }
        #endregion

        #region public properties
        /// <summary>
        /// Handed to EnsureVersionAndGetExePathAsync during login and reset after each launch
        /// attempt, whether it succeeds or fails.
        /// </summary>
        public ProgressViewModel Progress { get; } = new ProgressViewModel();

        public bool HasInitialized
        {
            get { return this._HasInitialized; }
            private set
            {
                this.SetValue(ref this._HasInitialized, value);
            }
        }

        public bool IsActive
        {
            get { return this._IsActive; }
            set
            {
                this.SetValue(ref this._IsActive, value);
            }
        }

        public long ID => this._model.ID;

        public string Name
        {
            get { return this._Name; }
            private set
            {
                this.SetValue(ref this._Name, value);
            }
        }

        public string Host => this._model.Host;

        public string Username
        {
            get { return this._Username; }
            set
            {
                this.SetValue(ref this._Username, value);
            }
        }

        public string Password
        {
            get { return this._Password; }
            set
            {
                this.SetValue(ref this._Password, value);
            }
        }

        public bool IsConnected
        {
            get { return this._IsConnected; }
            protected set
            {
                this.SetValue(ref this._IsConnected, value);
            }
        }

        public string RequiredVersion
        {
            get { return this._RequiredVersion; }
            protected set
            {
                this.SetValue(ref this._RequiredVersion, value);
            }
        }

        public bool HasRequiredVersion
        {
            get { return this._HasRequiredVersion; }
            protected set
            {
                this.SetValue(ref this._HasRequiredVersion, value);
            }
        }

        public string ServerVersion
        {
            get { return this._ServerVersion; }
            protected set
            {
                this.SetValue(ref this._ServerVersion, value);
            }
        }

        public string ServerUptime
        {
            get { return this._ServerUptime; }
            private set
            {
                this.SetValue(ref this._ServerUptime, value);
            }
        }

        public long ServerUptimeSeconds
        {
            get { return this._ServerUptimeSeconds; }
            private set
            {
                this.SetValue(ref this._ServerUptimeSeconds, value);
            }
        }

        /// <summary>
        /// Together with ServerUptimeSeconds this drives the displayed uptime, which is recomputed
        /// once per second only while IsActive is true.
        /// </summary>
        public DateTime ServerUptimeLastUpdated
        {
            get { return this._ServerUptimeLastUpdated; }
            private set
            {
                this.SetValue(ref this._ServerUptimeLastUpdated, value);
            }
        }

        /// <summary>
        /// Credentials must be typed in only for Credentials or ActiveDirectoryCredentials authentication without saved
        /// credentials. Active Directory never requires them.
        /// </summary>
        public bool RequiresCredentials => (this._model.Authentication is CredentialsAuthenticationMode.Credentials
            || this._model.Authentication is CredentialsAuthenticationMode.ActiveDirectoryCredentials)
            && !this._model.SaveCredentials;

        /// <summary>
        /// SetValue's result gates the extra notification, so AlarmEventsCount is announced only
        /// when the list reference actually changes.
        /// </summary>
        public List<AlarmEventViewModel> AlarmEvents
        {
            get { return this._AlarmEvents; }
            private set
            {
                if (this.SetValue(ref this._AlarmEvents, value)) {
                    this.RaisePropertyChanged(() => this.AlarmEventsCount);
                }
            }
        }

        /// <summary>
        /// A null list, as after a disconnect, reads as 0.
        /// </summary>
        public int AlarmEventsCount => this.AlarmEvents?.Count ?? 0;

        public string AlarmColor
        {
            get { return this._AlarmColor; }
            set
            {
                this.SetValue(ref this._AlarmColor, value);
            }
        }

        public List<UserViewModel> Users
        {
            get { return this._Users; }
            private set
            {
                if (this.SetValue(ref this._Users, value)) {
                    this.RaisePropertyChanged(() => this.UsersCount);
                }
            }
        }

        public int UsersCount => this.Users?.Count ?? 0;

        public bool IsDefault
        {
            get { return this._IsDefault; }
            set
            {
                this.SetValue(ref this._IsDefault, value);
            }
        }
        #endregion

        /// <summary>
        /// Example: Credentials with SaveCredentials false returns null so the user types a name;
        /// with SaveCredentials true it returns DefaultUsername. Active Directory returns a display
        /// label, not a login name, and any exception while reading the current principal becomes
        /// an error text.
        /// </summary>
        private string GetUserName(Server model)
        {
            switch (model.Authentication) {
                case CredentialsAuthenticationMode.Credentials:
                case CredentialsAuthenticationMode.ActiveDirectoryCredentials:
                {
                    if (!model.SaveCredentials) {
                        return null;
                    }

                    return model.DefaultUsername;
                }
                case CredentialsAuthenticationMode.ActiveDirectory:
                {
                    try {
                        var user = System.DirectoryServices.AccountManagement.UserPrincipal.Current;

                        return $"Sign in as {user?.Name}";
                    }
                    catch (Exception) {
                        return "Active Directory Error";
                    }
                }
                default:
                    return null;
            }
        }

		#region commands
		/// <summary>
		/// Sets HasInitialized first so the command disables itself; the connection result arrives
		/// later through WhenIsConnectedUpdated, not through the returned task.
		/// </summary>
		private Task ConnectAsync()
        {
            this.HasInitialized = true;

            this._projectService.Connect(this._model);

            return Task.CompletedTask;
        }

        /// <summary>
        /// Example: when connected in Credentials mode with saved credentials, this is true;
        /// without saved credentials both Username and Password must be non-empty. Active Directory
        /// is allowed only if the current principal can be read without an exception; disconnected
        /// or unknown modes give false.
        /// </summary>
        private bool CanLogin()
        {
            if (this.IsConnected) {
                switch (this._model.Authentication) {
                    case CredentialsAuthenticationMode.Credentials:
                    case CredentialsAuthenticationMode.ActiveDirectoryCredentials:
                    {
                        return !this.RequiresCredentials || (!string.IsNullOrEmpty(this.Username)
                                                             && !string.IsNullOrEmpty(this.Password));
                    }
                    case CredentialsAuthenticationMode.ActiveDirectory:
                    {
                        try {
                            _ = System.DirectoryServices.AccountManagement.UserPrincipal.Current;

                            return true;
                        }
                        catch {
                            return false;
                        }
                    }
                    default:
                        return false;
                }
            }
            else {
                return false;
            }
        }

        /// <summary>
        /// Steps run in order: mark this server as default, parse the required version, choose
        /// credentials, test them, then resolve the client path and launch. An exception from
        /// TestLoginAsync ends the method before anything is launched.
        /// </summary>
        private async Task LoginAsync()
        {
            this.IsDefault = true;
            await this._serverService.SetDefaultAsync(this.ID);

            // RequiredVersion is the string received in OnConnected and must be in System.Version
            // form, for example "1.2.3".
            var version = new Version(this.RequiredVersion);
            // Saved credentials use the stored default user name and password hash. Typed
            // credentials are hashed for Credentials and encrypted for ActiveDirectoryCredentials, matching what each
            // mode expects.
            var username = this.RequiresCredentials ? this.Username : this._model.DefaultUsername;
            // The stored hash stays in use unless credentials are typed; in Active Directory mode
            // both the user name and the hash come from the model.
            var passwordHash = this._model.DefaultPasswordHash;

            if (this.RequiresCredentials) {
                if (this._model.Authentication is CredentialsAuthenticationMode.Credentials) {
                    passwordHash = Hashing.HashPassword(this.Password);
                }
                else if (this._model.Authentication is CredentialsAuthenticationMode.ActiveDirectoryCredentials) {
                    passwordHash = Encryption.Encrypt(this.Password);
                }
            }

            await this._projectService.TestLoginAsync(username, passwordHash);

            // The finally block resets progress even when resolving the path or launching throws;
            // the exception still reaches the command.
            try {
                var path = await this._projectService.EnsureVersionAndGetExePathAsync(this.Progress);

                this._launcherService.Launch(path,
                                             username,
                                             passwordHash,
                                             this._model,
                                             version);
            }
            finally {
                this.Progress.Reset();
            }
        }

        /// <summary>
        /// The model is updated before saving, so it keeps the new name even if the save throws;
        /// any exception from the save is discarded.
        /// </summary>
        private async Task SaveServerNameAsync(string name)
        {
            this._model.Name = name;
            try {
                await this._serverService.SaveServerAsync(this._model);
            }
            catch (Exception) {
            }
        }
        #endregion

        /// <summary>
        /// Null input stays null, so the count reads 0 and the color is null rather than reflecting
        /// an empty list.
        /// </summary>
        private List<AlarmEventViewModel> CreateAlarmEvents(IEnumerable<LauncherAlarmInfoDTO> models)
        {
            if (models is null) {
                return null;
            }

            return models.Select(x => new AlarmEventViewModel(x))
                         .OrderBy(x => x.Level)
                         .ToList();
        }

        private List<UserViewModel> CreateUsers(IEnumerable<LauncherUserDTO> models)
        {
            if (models is null) {
                return null;
            }

            return models.Select(x => new UserViewModel(x))
                         .ToList();
        }

        /// <summary>
        /// IsConnected is set before the awaited call so the Login command re-evaluates at once.
        /// The initialization message then fills in uptime and version details, and any exception
        /// is shown as an error notification instead of being thrown.
        /// </summary>
        private async void OnConnected()
        {
            this.IsConnected = true;

            try {
                var message = await this._projectService.InitializeProjectAsync(this._model);

                this.ServerUptimeSeconds = message.ServerUptimeSeconds;
                this.ServerVersion = message.ServerSoftwareVersion;
                this.RequiredVersion = message.RequiredClientVersion;

                // Project details are optional; without them, name, alarms and users keep their
                // previous values. Setting Name here also triggers a save to the server store.
                if (message.ProjectDetails is not null) {
                    this.Name = message.ProjectDetails.ProjectName;
                    this.AlarmEvents = this.CreateAlarmEvents(message.ProjectDetails.ActiveAlarmEvents);
                    this.Users = this.CreateUsers(message.ProjectDetails.ConnectedUsers);
                }

                // Depends on RequiredClientVersion from the same message, so it is checked after
                // the message has been applied.
                this.HasRequiredVersion = await this._projectService.HasRequiredVersionAsync(message.RequiredClientVersion);
            }
            catch (Exception e) {
                this.Notification = new NotificationMessage(e.Message, NotificationMessageType.Error, null);
            }
        }

        /// <summary>
        /// Resets every value derived from the server, so no stale version, uptime, alarm or user
        /// data remains while disconnected.
        /// </summary>
        private void OnDisconnected()
        {
            this.IsConnected = false;

            this.RequiredVersion = null;
            this.HasRequiredVersion = false;
            this.ServerVersion = null;
            // Setting uptime to 0 makes the uptime subscription stamp the current time
            // synchronously, so the timestamp has to be cleared after it, on the next line, to end
            // at MinValue.
            this.ServerUptimeSeconds = 0;
            this.ServerUptimeLastUpdated = DateTime.MinValue;

            this.AlarmEvents = null;
            this.Users = null;
        }
    }
}
