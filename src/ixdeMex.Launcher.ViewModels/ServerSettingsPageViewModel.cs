/*
 * Edits the settings for one server connection in two steps. First the user enters host,
 * authentication and proxy details and connects to list the server's projects; then they pick a
 * project and save. OnNavigate must run first, because LoadModel fills every field from a Server
 * and keeps it as _model, and later calls read its ID, ProjectID and Order. The option collections
 * for authentication, credentials and proxy mode push their selections into flags the view binds
 * to. Connecting and saving both build a fresh Server from the current fields through
 * GetUpdatedModel, and CanSetProjects swaps the visible buttons between the two steps.
 */
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using DynamicData.Binding;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Reactive.Subjects;
using System.Threading.Tasks;
using System.DirectoryServices.AccountManagement;

namespace ixdeMex.Launcher.ViewModels
{
    public class ServerSettingsPageViewModel : SavePageViewModel, INavigateTo, INavigateTo<INameID>
    {
        /// <summary>
        /// Server last loaded by LoadModel. Only its ID, ProjectID and Order are read back; all
        /// edits live in the page properties until GetUpdatedModel copies them out.
        /// </summary>
        private Server _model;
        private readonly IServerService _serverService;
        private readonly ILiveServerService _liveServerService;
        private string _Host;
        private bool _ShowCredentials = false;
        private bool _HasCredentials = false;
        private string _Username;
        private string _Password;
        /// <summary>
        /// Hash or encrypted value carried over from the loaded Server. While it is non-empty,
        /// GetUpdatedModel sends it unchanged instead of processing Password.
        /// </summary>
        private string _HashedPassword;
        private string _ProxyHost;
        private string _ProxyUsername;
        private string _ProxyPassword;
        private string _ProxyProjectGUID;
        private bool _IsProxySocks5 = false;
        private bool _IsProxyRelay = false;
        private bool _CanSetProjects = false;
        private IEnumerable<LiveProjectSummaryViewModel> _Projects;
        private LiveProjectSummaryViewModel _SelectedProject;

        public ServerSettingsPageViewModel(IServerService serverService, ILiveServerService liveServerService)
        {
            _serverService = serverService ?? throw new ArgumentNullException(nameof(serverService));
            _liveServerService = liveServerService ?? throw new ArgumentNullException(nameof(liveServerService));

            Authentication = new OptionCollection<CredentialsAuthenticationMode>(true);
            ProxyConnectionMode = new OptionCollection<ProxyMode>(true);
            // Required maps to false and Saved maps to true. The selection becomes
            // Server.SaveCredentials and drives HasCredentials.
            Credentials = new OptionCollection<bool> { { Labels.Required, false }, { "Saved", true } };

            BackCommand = this.CreateCommand(Back).DisposeWith(this);
            // Connect may run only while IsLoaded is true. Each change of IsLoaded re-evaluates
            // CanExecuteWhenLoaded, which reads the property itself rather than the emitted Unit.
            ConnectCommand = this.CreateCommand(ConnectAsync,
                this.WhenValueChanged(x => x.IsLoaded).ToUnit().Select(CanExecuteWhenLoaded))
                .DisposeWith(this);

            // The connect step shows Cancel and Connect; once projects are loaded, Back, Cancel
            // and Save.
            var whenCanSetProjects = this.WhenValueChanged(x => x.CanSetProjects);
            // WhenValueChanged emits the current value on subscribe, so the page opens with the
            // connect buttons, because CanSetProjects starts false.
            whenCanSetProjects.Where(x => !x).Select(GetConnectCommands).Subscribe(LoadConnectCommands).DisposeWith(this);
            whenCanSetProjects.Where(x => x).Select(GetSaveCommands).Subscribe(LoadSaveCommands).DisposeWith(this);

            // Username and password apply to every mode but Active Directory, which signs in as
            // the current Windows user.
            Authentication.WhenSelectedValueUpdated()
                .Select(x => x != CredentialsAuthenticationMode.ActiveDirectory)
                .Subscribe(UpdateShowCredentials)
                .DisposeWith(this);
            Credentials.WhenSelectedValueUpdated().Subscribe(UpdateHasCredentials).DisposeWith(this);

            // Both proxy flags follow the selected mode, so at most one of them is true, and
            // Disabled clears both.
            ProxyConnectionMode.WhenSelectedValueUpdated().Subscribe(UpdateIsProxySocks5).DisposeWith(this);
            ProxyConnectionMode.WhenSelectedValueUpdated().Subscribe(UpdateIsProxyRelay).DisposeWith(this);

            // A typed password replaces the stored hash; LoadModel sets the placeholder before the
            // stored hash, so loading keeps it.
            this.WhenValueChanged(x => x.Password, false).ToUnit().Subscribe(ResetHashedPassword).DisposeWith(this);
        }

        public IObservableCommand BackCommand { get; private set; }
        public IObservableCommand ConnectCommand { get; private set; }

        public string Host
        {
            get { return _Host; }
            set { SetValue(ref _Host, value); }
        }

        public OptionCollection<CredentialsAuthenticationMode> Authentication { get; private set; }

        public bool ShowCredentials
        {
            get { return _ShowCredentials; }
            private set { SetValue(ref _ShowCredentials, value); }
        }

        public bool HasCredentials
        {
            get { return _HasCredentials; }
            private set { SetValue(ref _HasCredentials, value); }
        }

        public string Username
        {
            get { return _Username; }
            set { SetValue(ref _Username, value); }
        }

        public string Password
        {
            get { return _Password; }
            set { SetValue(ref _Password, value); }
        }

        public string HashedPassword
        {
            get { return _HashedPassword; }
            set { SetValue(ref _HashedPassword, value); }
        }

        public OptionCollection<ProxyMode> ProxyConnectionMode { get; private set; }

        public string ProxyHost
        {
            get { return _ProxyHost; }
            set { SetValue(ref _ProxyHost, value); }
        }

        public string ProxyUsername
        {
            get { return _ProxyUsername; }
            set { SetValue(ref _ProxyUsername, value); }
        }

        public string ProxyPassword
        {
            get { return _ProxyPassword; }
            set { SetValue(ref _ProxyPassword, value); }
        }

        public string ProxyProjectGUID
        {
            get { return _ProxyProjectGUID; }
            set { SetValue(ref _ProxyProjectGUID, value); }
        }
       
        public bool IsProxySocks5
        {
            get { return _IsProxySocks5; }
            set { SetValue(ref _IsProxySocks5, value); }
        }

        public bool IsProxyRelay
        {
            get { return _IsProxyRelay; }
            set { SetValue(ref _IsProxyRelay, value); }
        }

        public bool IsProxyValid
        {
            get
            {
                // Example: Socks5 with a host and username but an empty password gives false.
                // Relay needs only the project GUID. Any mode value not listed counts as invalid.
                switch(ProxyConnectionMode.SelectedValue)
                {
                    case ProxyMode.Disabled:
                        return true;
                    case ProxyMode.Socks5:
                        return !string.IsNullOrEmpty(ProxyHost) &&
                            !string.IsNullOrEmpty(ProxyUsername) &&
                            !string.IsNullOrEmpty(ProxyPassword);
                    case ProxyMode.Relay:
                        return !string.IsNullOrEmpty(ProxyProjectGUID);
                    default:
                        return false;
                }
            }
        }

        public bool CanSetProjects
        {
            get { return _CanSetProjects; }
            set { SetValue(ref _CanSetProjects, value); }
        }

        public IEnumerable<LiveProjectSummaryViewModel> Projects
        {
            get { return _Projects; }
            set { SetValue(ref _Projects, value); }
        }

        public LiveProjectSummaryViewModel SelectedProject
        {
            get { return _SelectedProject; }
            set { SetValue(ref _SelectedProject, value); }
        }

        public OptionCollection<bool> Credentials { get; private set; }

        public Task OnNavigate()
        {
            Title = "Add Project";
            LoadModel(new Server());

            return Task.CompletedTask;
        }

        /// <summary>
        /// The stored Server is fetched by the item's ID before the fields are filled. The title
        /// uses the item's name, not the name on the fetched Server.
        /// </summary>
        public async Task OnNavigate(INameID item)
        {
            Title = $"Edit Project - {item.Name}";
            LoadModel(await _serverService.GetServerAsync(item.ID));
        }

        /// <summary>
        /// CanSetProjects turns true only after the projects load. If LoadProjectsAsync throws, the
        /// page stays on the connect step.
        /// </summary>
        private async Task ConnectAsync()
        {
            await LoadProjectsAsync();
            CanSetProjects = true;
        }

        /// <summary>
        /// Returns to the connect step. Projects and SelectedProject keep their values until the
        /// next connect replaces them.
        /// </summary>
        private void Back()
        {
            CanSetProjects = false;
        }

        private async Task LoadProjectsAsync()
        {
            // Projects are fetched with a Server built from the current, unsaved fields, so a
            // changed host or credentials apply before anything is saved.
            var model = GetUpdatedModel();

            var projects = await _liveServerService.GetProjectsAsync(model);

            Projects = projects
                .Select(x =>
                {
                    return new LiveProjectSummaryViewModel(x);
                })
                .ToList();

            // Preselects the project the loaded Server was saved with. If none matches, the first
            // project is chosen. An empty list leaves SelectedProject null, which GetUpdatedModel
            // turns into ProjectID 0 and a null Name.
            SelectedProject = Projects.FirstOrDefault(x => x.ID == _model.ProjectID);

            if (SelectedProject == null)
            {
                SelectedProject = Projects.FirstOrDefault();
            }
        }

        private void LoadModel(Server model)
        {
            _model = model;
            Host = model.Host;
            Username = model.DefaultUsername;
            // Eight bullets fill the box when a hash is stored. As long as HashedPassword keeps
            // that hash, the bullets are never hashed or encrypted.
            Password = (!string.IsNullOrEmpty(model.DefaultPasswordHash) ? new string('•', 8) : null);
            HashedPassword = model.DefaultPasswordHash;
            ProxyConnectionMode.SelectedValue = model.ProxyMode;
            ProxyHost = model.ProxyHost;
            ProxyUsername = model.ProxyUsername;
            ProxyPassword = model.ProxyPassword;
            ProxyProjectGUID = model.ProxyProjectGUID;
            // Setting these selections fires their subscriptions, which bring HasCredentials,
            // ShowCredentials and the proxy flags in line with the loaded Server.
            Credentials.SelectedValue = model.SaveCredentials;
            Authentication.SelectedValue = model.Authentication;
        }

        private Server GetUpdatedModel()
        {
            // pass stays null for any mode other than Credentials and ActiveDirectoryCredentials,
            // so an Active Directory server is saved without a password.
            string pass = null;

            // Example: editing a saved server shows bullets and keeps its hash in HashedPassword,
            // so that hash is sent again. Typing a new password clears HashedPassword through
            // ResetHashedPassword, so the new text is hashed or encrypted below.
            if (Authentication.SelectedValue == CredentialsAuthenticationMode.Credentials) //local/SQL
            {
                pass = string.IsNullOrEmpty(HashedPassword) ? Hashing.HashPassword(Password) : HashedPassword; //High security since we are just sending hashes instead of password
            }
            else if (Authentication.SelectedValue == CredentialsAuthenticationMode.ActiveDirectoryCredentials) //Windows
            {
                //This encrypted password has to be reversable since the windows login uses the plain password
                //High security since the encryption is thrown away in the fat app and only stored in memory in the launcher
                pass = string.IsNullOrEmpty(HashedPassword) ? Encryption.Encrypt(Password) : HashedPassword;
            }

            // ID and Order come from the loaded Server, so an edited server keeps its identity and
            // position. Application and Source are always set to the launcher and user values.
            var model = new Server
            {
                ID = _model.ID,
                Host = Host,
                DefaultUsername = Username,
                DefaultPasswordHash = pass, //Since we don't want to store the unencrypted password we are storing a hash.This is as secure as the users make it.
                ProjectID = (SelectedProject == null ? 0 : SelectedProject.ID),
                Name = SelectedProject?.Name, //Denormalising project name so no need to fetch it
                ProxyMode = ProxyConnectionMode.SelectedValue,
                ProxyHost = ProxyHost,
                ProxyUsername = ProxyUsername,
                ProxyPassword = ProxyPassword,
                ProxyProjectGUID = ProxyProjectGUID,
                Application = ApplicationSource.Launcher,
                Source = CreatedSource.User,
                SaveCredentials = Credentials.SelectedValue,
                Authentication = Authentication.SelectedValue,
                Order = _model.Order
            };

            return model;
        }

        protected override async Task Save()
        {
            // Saves exactly what GetUpdatedModel builds from the current fields, including the
            // selected project chosen after connecting.
            var model = GetUpdatedModel();

            await _serverService.SaveServerAsync(model);
        }

        /// <summary>
        /// The argument is not read. Each call builds new Cancel and Connect entries, with Connect
        /// as the default command.
        /// </summary>
        private CommandViewModel[] GetConnectCommands(bool canSetProjects)
        {
            return new CommandViewModel[]
            {
                new CommandViewModel(CloseCommand, "Cancel", isCloseCommand: true),
                new CommandViewModel(ConnectCommand, "Connect", isDefaultCommand: true)
            };
        }

        private void LoadConnectCommands(CommandViewModel[] commands)
        {
            Commands.BatchLoad(commands);
        }

        /// <summary>
        /// Used once projects are loaded. Back returns to the connect step, and Save becomes the
        /// default command.
        /// </summary>
        private CommandViewModel[] GetSaveCommands(bool canSetProjects)
        {
            return new CommandViewModel[]
            {
                new CommandViewModel(BackCommand, "Back"),
                new CommandViewModel(CloseCommand, "Cancel", isCloseCommand: true),
                new CommandViewModel(SaveCommand, "Save", isDefaultCommand: true)
            };
        }

        private void LoadSaveCommands(CommandViewModel[] commands)
        {
            Commands.BatchLoad(commands);
        }

        private void UpdateIsProxySocks5(ProxyMode mode)
        {
            IsProxySocks5 = mode == ProxyMode.Socks5;
        }

        private void UpdateIsProxyRelay(ProxyMode mode)
        {
            IsProxyRelay = mode == ProxyMode.Relay;
        }

        private bool CanExecuteWhenLoaded(Unit unit)
        {
            // Reads IsLoaded at the moment of each change, so the Unit value itself carries no
            // information.
            return IsLoaded;
        }

        private void ResetHashedPassword(Unit unit)
        {
            HashedPassword = null; //This is the only property that should ever forces a new password instead of supporting the cached one 
        }

        private void UpdateShowCredentials(bool showCredentials)
        {
            ShowCredentials = showCredentials;
        }

        private void UpdateHasCredentials(bool hasCredentials)
        {
            HasCredentials = hasCredentials;
        }
    }
}
