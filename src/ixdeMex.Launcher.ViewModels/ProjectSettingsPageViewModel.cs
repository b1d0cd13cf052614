/*
 * Edits a project's connection settings in a page that saves through the projects service.
 * Navigating with no argument or with a ProjectFolder starts a new Project, and navigating with a
 * Project edits that project; each path calls LoadModel to copy the model into bindable
 * properties. Password edits are hashed into HashedPassword, and the selected proxy mode sets the
 * Socks5 and Relay flags. ConnectCommand sends the current, unsaved settings to the live server to
 * list its projects, then sets CanSetProjects. Save builds a new Project from the same properties
 * and stores it.
 */
using ixdeMex.Framework.Comms;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;
using System;
using System.Collections.Generic;
using System.Linq;
using DynamicData.Binding;
using System.Reactive;
using System.Reactive.Linq;
using System.Threading.Tasks;

namespace ixdeMex.Launcher.ViewModels
{
    public class ProjectSettingsPageViewModel : SavePageViewModel, INavigateTo, INavigateTo<ProjectFolder>, INavigateTo<Project>
    {
        /// <summary>
        /// Holds the project that was last loaded. GetProject takes ID, Order and Folder from it,
        /// and LoadProjects matches on its ProjectID, so LoadModel must run before Connect or Save.
        /// </summary>
        private Project _Model;
        private readonly IProjectsService _ProjectsService;
        private readonly ILiveServerService _LiveServerService;

        private string _Host;
        private string _Username;
        private string _Password;
        private string _HashedPassword;
        private string _ProxyHost;
        private string _ProxyUsername;
        private string _ProxyPassword;
        private string _ProxyProjectGUID;
        private bool _IsProxySocks5;
        private bool _IsProxyRelay;
        private bool _CanSetProjects;

        private IEnumerable<LiveProjectSummaryViewModel> _Projects;
        private LiveProjectSummaryViewModel _SelectedProject;

        public ProjectSettingsPageViewModel(IProjectsService projectsService, ILiveServerService liveServerService)
        {
            _ProjectsService = projectsService ?? throw new ArgumentNullException(nameof(projectsService));
            _LiveServerService = liveServerService ?? throw new ArgumentNullException(nameof(liveServerService));

            this.ProxyConnectionMode = new OptionCollection<ProxyMode>(true);

            // Only clears CanSetProjects; the settings already typed and the fetched Projects are
            // kept.
            this.BackCommand = this.CreateCommand(() => { this.CanSetProjects = false; }).DisposeWith(this);
            // The command's condition follows changes to IsLoaded. CanSetProjects becomes true
            // only after LoadProjects finishes, so a failed server call leaves it false.
            this.ConnectCommand = this.CreateCommand(async () =>
            {
                await this.LoadProjects();
                this.CanSetProjects = true;
            }, this.WhenValueChanged(x => x.IsLoaded)).DisposeWith(this);

            this.ProxyConnectionMode.WhenSelectedValueUpdated()
                .Subscribe(x =>
                {
                    // Both flags are false for Disabled or any other mode, and at most one of them
                    // is true.
                    this.IsProxySocks5 = x == ProxyMode.Socks5;
                    this.IsProxyRelay = x == ProxyMode.Relay;
                })
                .DisposeWith(this);

            // LoadModel sets the placeholder before the stored hash, so loading keeps that hash.
            this.WhenValueChanged(x => x.Password, false).Subscribe(_ => this.UpdateHashedPassword()).DisposeWith(this);
        }

        #region [ Commands   ]

        public IObservableCommand BackCommand { get; private set; }

        public IObservableCommand ConnectCommand { get; private set; }

        #endregion

        #region [ Properties : Public        ]

        public string Host
        {
            get { return _Host; }
            set { this.SetValue(ref _Host, value); }
        }

        public string Username
        {
            get { return _Username; }
            set { this.SetValue(ref _Username, value); }
        }

        public string Password
        {
            get { return _Password; }
            set { this.SetValue(ref _Password, value); }
        }

        /// <summary>
        /// Set only by UpdateHashedPassword and LoadModel; GetProject stores this value, not
        /// Password.
        /// </summary>
        public string HashedPassword
        {
            get { return _HashedPassword; }
            private set { this.SetValue(ref _HashedPassword, value); }
        }

        public OptionCollection<ProxyMode> ProxyConnectionMode { get; private set; }

        public string ProxyHost
        {
            get { return _ProxyHost; }
            set { this.SetValue(ref _ProxyHost, value); }
        }

        public string ProxyUsername
        {
            get { return _ProxyUsername; }
            set { this.SetValue(ref _ProxyUsername, value); }
        }

        public string ProxyPassword
        {
            get { return _ProxyPassword; }
            set { this.SetValue(ref _ProxyPassword, value); }
        }

        public string ProxyProjectGUID
        {
            get { return _ProxyProjectGUID; }
            set { this.SetValue(ref _ProxyProjectGUID, value); }
        }

        public bool IsProxySocks5
        {
            get { return this._IsProxySocks5; }
            private set { this.SetValue(ref this._IsProxySocks5, value); }
        }

        public bool IsProxyRelay
        {
            get { return this._IsProxyRelay; }
            private set { this.SetValue(ref this._IsProxyRelay, value); }
        }

        /// <summary>
        /// Disabled needs nothing, Socks5 needs host, username and password, Relay needs only the
        /// project GUID, and any other mode is invalid.
        /// </summary>
        public bool IsProxyValid
        {
            get
            {
                switch (this.ProxyConnectionMode.SelectedValue)
                {
                    case ProxyMode.Disabled: return true;
                    case ProxyMode.Socks5: return !String.IsNullOrEmpty(this.ProxyHost)
                            && !String.IsNullOrEmpty(this.ProxyUsername)
                            && !String.IsNullOrEmpty(this.ProxyPassword);
                    case ProxyMode.Relay: return !String.IsNullOrEmpty(this.ProxyProjectGUID);
                    default: return false;
                }
            }
        }

        /// <summary>
        /// Connect sets this to true after projects load, and Back sets it to false.
        /// </summary>
        public bool CanSetProjects
        {
            get { return _CanSetProjects; }
            set { this.SetValue(ref _CanSetProjects, value); }
        }

        public IEnumerable<LiveProjectSummaryViewModel> Projects
        {
            get { return this._Projects; }
            set { this.SetValue(ref this._Projects, value); }
        }

        public LiveProjectSummaryViewModel SelectedProject
        {
            get { return this._SelectedProject; }
            set { this.SetValue(ref this._SelectedProject, value); }
        }

        #endregion

        #region [ Methods    : Public        ]

        /// <summary>
        /// Starts a new Project with default values and leaves Title unchanged.
        /// </summary>
        public Task Add()
        {
            this.LoadModel(new Project());
            return Task.CompletedTask;
        }

        Task INavigateTo.OnNavigate()
        {
            return this.Add();
        }

        /// <summary>
        /// Works like Add() but places the new project in the given folder, which GetProject
        /// carries through to the saved project.
        /// </summary>
        public Task Add(ProjectFolder folder)
        {
            this.LoadModel(new Project() { Folder = folder });
            return Task.CompletedTask;
        }

        Task INavigateTo<ProjectFolder>.OnNavigate(ProjectFolder folder)
        {
            return this.Add(folder);
        }

        public Task Edit(Project project)
        {
            if (project == null) throw new ArgumentNullException(nameof(project));

            // Only the edit path sets Title, which becomes the Project label, a dash and the
            // project's name.
            this.Title = Labels.Project + " - " + project.Name;

            this.LoadModel(project);
            return Task.CompletedTask;
        }

        Task INavigateTo<Project>.OnNavigate(Project project)
        {
            return this.Edit(project);
        }

        #endregion

        private void UpdateHashedPassword()
        {
            try
            {
                // An empty or null Password clears the hash. If hashing throws, HashedPassword
                // keeps its previous value and the error is shown through Notification.
                this.HashedPassword = String.IsNullOrEmpty(this.Password) ? null : Hashing.HashPassword(this.Password);
            }
            catch (Exception ex)
            {
                this.Notification = new NotificationMessage(ex);
            }
        }

        private async Task LoadProjects()
        {
            // Uses the form's current values rather than the stored project, so the server is
            // queried with whatever host and credentials are being edited.
            var model = this.GetProject();
            var results = await _LiveServerService.GetProjectsAsync(model);
            // ToList builds the view models once, so Projects does not create new ones each time
            // it is enumerated.
            this.Projects = results
                .Select(x => new LiveProjectSummaryViewModel(x))
                .ToList();

            // If no live project has the model's ProjectID, the first one is taken instead.
            // SelectedProject stays null when the server returns no projects.
            this.SelectedProject = this.Projects.FirstOrDefault(x => x.ID == this._Model.ProjectID);

            if (this.SelectedProject == null)
            {
                this.SelectedProject = this.Projects.FirstOrDefault();
            }
        }

        #region [ Methods    : Private       ]

        private void LoadModel(Project model)
        {
            this._Model = model;
            this.Host = model.Host;
            this.Username = model.Username;
            // The stored password itself is never put in Password. Eight bullet characters only
            // mark that a hash exists, and null shows that there is none.
            this.Password = !String.IsNullOrEmpty(model.PasswordHash) ? new string('•', 8) : null;
            this.HashedPassword = model.PasswordHash;
            // Setting the mode here also updates IsProxySocks5 and IsProxyRelay through the
            // constructor's subscription.
            this.ProxyConnectionMode.SelectedValue = model.ProxyMode;
            this.ProxyHost = model.ProxyHost;
            this.ProxyUsername = model.ProxyUsername;
            this.ProxyPassword = model.ProxyPassword;
            this.ProxyProjectGUID = model.ProxyProjectGUID;
        }

        /// <summary>
        /// Builds a fresh Project rather than changing _Model. ID, Order and Folder come from the
        /// loaded model and the rest from the form. With no selected live project, ProjectID is 0
        /// and Name is null, because Name is taken from the selection rather than typed in.
        /// </summary>
        private Project GetProject()
        {
            var result = new Project()
            {
                ID = this._Model.ID,
                Host = this.Host,
                Username = this.Username,
                PasswordHash = this.HashedPassword,
                ProjectID = this.SelectedProject == null ? 0 : this.SelectedProject.ID,
                Name = this.SelectedProject?.Name,
                ProxyMode = this.ProxyConnectionMode.SelectedValue,
                ProxyHost = this.ProxyHost,
                ProxyUsername = this.ProxyUsername,
                ProxyPassword = this.ProxyPassword,
                ProxyProjectGUID = this.ProxyProjectGUID,
                Order = this._Model.Order,
                Folder = this._Model.Folder
            };

            return result;
        }

        protected override async Task Save()
        {
            // Saves the snapshot built by GetProject; _Model itself is left as it was loaded.
            var project = this.GetProject();

            await this._ProjectsService.SaveProjectAsync(project);
        }

        #endregion
    }
}
