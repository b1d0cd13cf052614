/*
 * Builds the launcher's project list and dialog hosting. Running LoadProjectsCommand fetches the
 * server cache and wraps each server in a ProjectViewModel. It then filters the list by search
 * text, sorts it by name and binds it into Projects on the main thread. Selection changes mark one
 * project active, and setting one project as default clears the flag on the rest. Dialog
 * navigation requests, from this view model or any project, create a page through the factory and
 * hold it in Dialog until the page asks to close. Subscriptions end with the view model through
 * DisposeWith.
 */
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Reactive.Subjects;
using System.Threading.Tasks;
using DynamicData;
using DynamicData.Binding;

using ixdeMex.Framework;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;

namespace ixdeMex.Launcher.ViewModels
{

    public class LauncherViewModel : WindowViewModel, IMainWindowViewModel
    {

		#region Private Fields
		private readonly IServerService _ServerService;
		private readonly IPageFactory _PageFactory;
		private readonly INavigationRouter _Router;
		private readonly ILauncherService _LauncherService;
		/// <summary>
		/// Called once per server entry in LoadProjectsAsync, so each ProjectViewModel receives its
		/// own ILiveProjectService.
		/// </summary>
		private readonly Func<ILiveProjectService> _ProjectServiceFactory;
		private readonly ISchedulerProvider _SchedulerProvider;
		private string _Version;
		private string _TitleVersion;
		private IPage _Dialog;
		private ProjectViewModel _SelectedProject;
		private bool _HasNoProjects;
		private string _ProjectSearch;
		private bool _ShowSearch;
		#endregion Private Fields

        #region Constructors
        public LauncherViewModel(
            IServerService serverService,
            IPageFactory pageFactory,
            INavigationRouter router,
            ILauncherService launcherService,
            Func<ILiveProjectService> projectServiceFactory,
            ISchedulerProvider schedulerProvider)
        {
            _ServerService = serverService ?? throw new ArgumentNullException(nameof(serverService));
            _PageFactory = pageFactory ?? throw new ArgumentNullException(nameof(pageFactory));
            _Router = router ?? throw new ArgumentNullException(nameof(router));
            _LauncherService = launcherService ?? throw new ArgumentNullException(nameof(launcherService));
            _ProjectServiceFactory = projectServiceFactory ?? throw new ArgumentNullException(nameof(projectServiceFactory));
            _SchedulerProvider = schedulerProvider ?? throw new ArgumentNullException(nameof(schedulerProvider));

            LinksManager = new LinksManagerViewModel(schedulerProvider).DisposeWith(this);

            // Enabled only while IsLoaded is false; LoadProjectsAsync sets it true at the end, so
            // the pipelines are wired once.
            LoadProjectsCommand = this.CreateCommand(
                LoadProjectsAsync,
                this.WhenPropertyValueChanged(x => x.IsLoaded).Select(x => !x))
                .DisposeWith(this);

            // Enabled only while a dialog is open, and closes whichever page Dialog holds at
            // execution time.
            CloseDialogCommand = this.CreateCommand(
                () => CloseDialog(Dialog),
                this.WhenPropertyIsNotNull(x => x.Dialog))
                .DisposeWith(this);

            // Passes no page instance; HandleNavigationRequest creates the page from the factory
            // and stores it as TargetInstance.
            AddProjectCommand = this.CreateCommand(
                () => this.Navigate(NavigationType.Dialog, default(ServerSettingsPageViewModel)))
                .DisposeWith(this);

            // Switch listens only to the current dialog's close requests; when Dialog becomes null
            // it switches to an empty stream, so a closed page's later requests are ignored.
            this.WhenPropertyValueChanged(x => x.Dialog)
                .Select(x => x is null ? Observable.Empty<IPage>() : x.WhenCloseRequested)
                .Switch()
                .Subscribe(x => CloseDialog(x))
                .DisposeWith(this);

            // Buffer(2, 1) pairs each value with the one before it, e.g. values A, B, C give [A,
            // B] then [B, C].
            this.WhenPropertyValueChanged(x => x.SelectedProject)
                .Buffer(2, 1)
                .Subscribe(x => OnSelectedProjectChanged(x[0], x[1]))
                .DisposeWith(this);

            // Requests raised by this view model or by any item in Projects arrive here; only
            // Dialog-context requests are handled.
            WhenNavigateRequested
                .Merge(Projects.WhenCollectionItemNavigationRequested())
                .Where(x => CanHandleNavigationRequest(x))
                .Subscribe(x => HandleNavigationRequest(x))
                .DisposeWith(this);

            // Recomputed whenever either part changes, e.g. Title "Launcher" and Version "2.1"
            // give "Launcher 2.1".
            this.WhenChanged(x => x.Title, x => x.Version, (x, title, version) => $"{title} {version}")
                .Subscribe(x => TitleVersion = x)
                .DisposeWith(this);

            // On every change to Projects, ConnectCommand is tried on all items in the collection,
            // including items that were already present.
            Projects.WhenCollectionChanged()
                .SelectMany(x => x.Sender.Select(y => y.ConnectCommand))
                .Subscribe(x => x.TryExecute())
                .DisposeWith(this);
        }
        #endregion Constructors

        #region Commands

        public IObservableCommand CloseDialogCommand { get; private set; }

        public IObservableCommand LoadProjectsCommand { get; private set; }

        public IObservableCommand AddProjectCommand { get; private set; }

        #endregion Commands

        #region Public Properties

        public LinksManagerViewModel LinksManager { get; private set; }

        public ObservableCollectionExtended<ProjectViewModel> Projects { get; private set; }
            = new ObservableCollectionExtended<ProjectViewModel>();

        /// <summary>
        /// Hides the base property but reads and writes through it, so both views of Title stay the
        /// same value.
        /// </summary>
        public new string Title
        {
            get { return base.Title; }
            set { base.Title = value; }
        }

        public string Version
        {
            get { return _Version; }
            set { this.SetValue(ref _Version, value); }
        }

        public string TitleVersion
        {
            get => _TitleVersion;
            private set
            {
                this.SetValue(ref _TitleVersion, value);
            }
        }

        public IPage Dialog
        {
            get => _Dialog;
            set => this.SetValue(ref _Dialog, value);
        }

        public ProjectViewModel SelectedProject
        {
            get => _SelectedProject;
            set => this.SetValue(ref _SelectedProject, value);
        }

        public bool HasNoProjects
        {
            get => _HasNoProjects;
            private set => this.SetValue(ref _HasNoProjects, value);
        }

        public string ProjectSearch
        {
            get => _ProjectSearch;
            set => this.SetValue(ref _ProjectSearch, value);
        }

        public bool ShowSearch
        {
            get => _ShowSearch;
            private set => this.SetValue(ref _ShowSearch, value);
        }

        #endregion Public Properties

        #region Private Methods
        private async Task LoadProjectsAsync()
        {
            var serversCache = await _ServerService.GetServersAsync(ApplicationSource.Launcher);

            // The search box appears once there are more than 8 servers: 9 shows it, 8 hides it.
            serversCache.CountChanged
                .Select(x =>  x > 8)
                .Subscribe(x => ShowSearch = x)
                .DisposeWith(this);

            serversCache.CountChanged
                .Select(x => x == 0)
                .Subscribe(x => HasNoProjects = x)
                .DisposeWith(this);

            // Each search string becomes a predicate, rebuilt only after typing pauses for 100 ms.
            var filterForProjects = this.WhenPropertyValueChanged(x => x.ProjectSearch)
                .Throttle(TimeSpan.FromMilliseconds(100))
                .Select(ProjectFilter);

            // Publish shares one Transform, so each server gets exactly one ProjectViewModel
            // across every subscriber. DisposeMany disposes a view model when its server leaves
            // the cache. Nothing flows until Connect is called after all subscribers are attached.
            var projectsCache = serversCache.Connect()
                .Transform(x => new ProjectViewModel(
                    _ServerService,
                    _LauncherService,
                    _ProjectServiceFactory(),
                    _SchedulerProvider,
                    x))
                .DisposeMany()
                .Publish();

            // The filtered list is sorted by Name, moved to the main thread and bound into
            // Projects.
            projectsCache.Filter(filterForProjects)
                .Sort(SortExpressionComparer<ProjectViewModel>.Ascending(x => x.Name))
                .ObserveOn(_SchedulerProvider.MainThread)
                .Bind(Projects, this, x => x.SelectedProject)
                .Subscribe()
                .DisposeWith(this);

            // Skip(1) ignores the first add changeset, which carries the initial load. After that,
            // a changeset with exactly one add clears the search and selects the new project, so
            // it cannot stay hidden by the filter.
            projectsCache
                .WhereReasonsAre(ChangeReason.Add)
                .Skip(1)
                .Where(x => x.Adds == 1)
                .Select(x => x.Select(i => i.Current).First())
                .ObserveOn(_SchedulerProvider.MainThread)
                .Subscribe(x =>
                {
                    ProjectSearch = null;
                    SelectedProject = x;
                })
                .DisposeWith(this);

            // With no search and no selection, the default project is chosen, or else the first
            // one. With search text, the first match is selected. With no search but an existing
            // selection, it is kept.
            Projects.WhenCollectionChanged()
                .Subscribe(x => 
                {
                    if (string.IsNullOrEmpty(ProjectSearch) && 
                        SelectedProject == null)
                    {
                        SelectedProject = Projects
                            .Where(s => s.IsDefault)
                            .FirstOrDefault();

                        if (SelectedProject == null)
                        {
                            SelectedProject = Projects
                                .FirstOrDefault();
                        }
                    }
                    else if (!string.IsNullOrEmpty(ProjectSearch))
                    {
                        SelectedProject = Projects
                            .FirstOrDefault();
                    }
                })
                .DisposeWith(this);

            // Holds every project, unfiltered, so the default loop below also reaches projects
            // hidden by the search.
            var allProjects = projectsCache.AsObservableCache()
                .DisposeWith(this);

            // When any project turns default, every other one is set false, leaving at most one
            // default; those false updates are dropped by the Where.
            projectsCache
                .WhenPropertyChanged(x => x.IsDefault)
                .Where(x => x.Value)
                .Subscribe(x =>
                {
                    foreach(var search in allProjects.Items)
                    {
                        search.IsDefault = search == x.Sender;
                    }
                })
                .DisposeWith(this);

            // Connecting last lets every subscriber above receive the initial items.
            projectsCache.Connect().DisposeWith(this);

            serversCache.DisposeWith(this);

            // Disables LoadProjectsCommand.
            IsLoaded = true;
        }

        /// <summary>
        /// A null or empty search accepts every project. Otherwise it matches a case-insensitive
        /// substring of Name or Host, e.g. "prod" matches Host "PROD-01".
        /// </summary>
        private Func<ProjectViewModel, bool> ProjectFilter(string search)
        {
            if (string.IsNullOrEmpty(search))
            {
                return x => true;
            }

            return x => x.Name.Contains(search, StringComparison.InvariantCultureIgnoreCase) ||
                x.Host.Contains(search, StringComparison.InvariantCultureIgnoreCase);   
        }

        /// <summary>
        /// Keeps IsActive true only on the current selection; either side may be null when nothing
        /// is or was selected.
        /// </summary>
        private void OnSelectedProjectChanged(ProjectViewModel oldValue, ProjectViewModel newValue)
        {
            if (oldValue != null)
            {
                oldValue.IsActive = false;
            }

            if (newValue != null)
            {
                newValue.IsActive = true;
            }
        }

        /// <summary>
        /// Clearing Dialog first drops this page's close-request subscription before the page is
        /// told it was left.
        /// </summary>
        private void CloseDialog(IPage dlg)
        {
            Dialog = null;
            dlg.OnNavigatedFrom();
        }
        #endregion Private Methods

        #region Navigation

        public bool CanHandleNavigationRequest(NavigationRequest request)
            => request.Context == NavigationType.Dialog;

        /// <summary>
        /// Dialog is set before routing so the page is shown, and the request is told to use this
        /// instance rather than build another.
        /// </summary>
        public async void HandleNavigationRequest(NavigationRequest request)
        {
            var page = _PageFactory.Create(request.Target);
            Dialog = page;

            // Ensure the target instance is the same we created.
            request.TargetInstance = page;

            await _Router.RouteAsync(request);
        }

        #endregion Navigation
    }
}
