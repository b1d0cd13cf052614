/*
 * Edits one dashboard smart search in a dialog. Navigating with a dashboard, a tile or an existing
 * smart search leads to Add or Edit. Edit stores the model in _Model, fills Projects with one view
 * model per live project, and then selects a project. Save reads _Model and SelectedProject, so
 * Edit must run before Save. Whenever Projects changes, every project in it is asked to load.
 */
namespace ixdeMex.Launcher.ViewModels
{
	using System;
	using System.Linq;
	using System.Reactive;
	using System.Reactive.Linq;
	using ixdeMex.Framework.Core.MVVM;
	using ixdeMex.Framework.Core.Navigation;
	using ixdeMex.Framework.Core.Collections;
	using ixdeMex.Launcher.Services;
	using System.Threading.Tasks;
	using DynamicData;

	public class DashboardSmartSearchSettingsPageViewModel : SavePageViewModel
		, INavigateTo<Dashboard>
		, INavigateTo<DashboardTile>
		, INavigateTo<DashboardSmartSearch>
    {
		private DashboardSmartSearch _Model;
		private readonly IDashboardService _DashboardService;
		private readonly IProjectsService _ProjectsService;
		private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
		private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;
		public DynamicData.Binding.ObservableCollectionExtended<DashboardSmartSearchProjectViewModel> Projects { get; private set; } = new DynamicData.Binding.ObservableCollectionExtended<DashboardSmartSearchProjectViewModel>();
		public DashboardSmartSearchSettingsPageViewModel(IDashboardService dashboardService, IProjectsService projectsService, ILiveProjectProxyManager liveProjectServiceManager, System.Reactive.ISchedulerProvider schedulerProvider)
		{
			#region Contracts
			if (dashboardService == null) { throw new ArgumentNullException("dashboardService"); }
			if (projectsService == null) { throw new ArgumentNullException("projectsService"); }
			if (liveProjectServiceManager == null) { throw new ArgumentNullException("liveProjectServiceManager"); }
			if (schedulerProvider == null) { throw new ArgumentNullException("schedulerProvider"); }
			#endregion
			_DashboardService = dashboardService;
			_ProjectsService = projectsService;
			_LiveProjectServiceManager = liveProjectServiceManager;
			_SchedulerProvider = schedulerProvider;
			
			// On each collection change, LoadProjectCommand runs for every item in Projects at
			// that moment, not only for the added items, so existing projects are asked to load
			// again.
			this.Projects
				.WhenCollectionChanged()
				.SelectMany(_ => this.Projects)
				.Subscribe(x=>x.LoadProjectCommand.TryExecute(null))
				.DisposeWith(this)
				;

			this.Title = "Smart Search Settings";
		}
		private DashboardSmartSearchProjectViewModel _SelectedProject;
		public DashboardSmartSearchProjectViewModel SelectedProject { get { return _SelectedProject; } set { this.SetValue(ref _SelectedProject, value); } }
		public async Task Add(Dashboard dashboard)
		{
			// A new smart search has no Project, so Edit falls back to selecting the first
			// project.
			var i = new DashboardSmartSearch()
			{
				Dashboard = dashboard
			};

			await this.Edit(i);
		}
		async Task INavigateTo<Dashboard>.OnNavigate(Dashboard dashboard)
		{
			this.Add(dashboard);
		}


		public async Task Add(DashboardTile tile)
		{
			// Same as the dashboard overload, but it also records the tile the smart search
			// belongs under.
			var i = new DashboardSmartSearch()
			{
				Dashboard = tile.Dashboard,
				ParentTile = tile
			};

			await this.Edit(i);
		}
		async Task INavigateTo<DashboardTile>.OnNavigate(DashboardTile tile)
		{
			this.Add(tile);
		}

		public async Task Edit(DashboardSmartSearch smartSearch)
		{
			this._Model = smartSearch;

			// The result is a DynamicData source, and the pipeline below keeps Projects in step
			// with it.
			var livePojects = await this._ProjectsService.GetProjectsAsync();

			IObservable<Unit> whenLoaded = null;

			// Only the project whose ID matches the model's project gets the stored
			// ClientSmartSearchID. For example, with a model project ID of 7 and a client ID of
			// 12, project 7 starts at 12 and all others start at 0. ObserveOn comes before Bind so
			// that Projects changes on the main thread. DisposeMany disposes project view models
			// as they are removed, and the subscription ends with OnCloseDisposables when the page
			// closes.
			livePojects
				.Connect()
				.Transform(x=>new DashboardSmartSearchProjectViewModel(this._LiveProjectServiceManager, this._SchedulerProvider, x)
				{
					SelectedSmartSearchID = smartSearch.Project != null && x.ID == smartSearch.Project.ID ? smartSearch.ClientSmartSearchID : 0
				})
				.ObserveOn(this._SchedulerProvider.MainThread)
				.Bind(this.Projects, 25)
				.WhenLoaded(livePojects, ref whenLoaded)
				.DisposeMany()
				.Subscribe()
				.DisposeWith(this.OnCloseDisposables)
				;

			// WhenLoaded assigns this observable through the ref argument. Awaiting its first
			// value makes sure Projects is populated before a selection is attempted.
			await whenLoaded
				.FirstAsync();

			// Select current project
			if (smartSearch.Project != null)
			{
				// This is null if the saved project is no longer among the live projects.
				this.SelectedProject = this.Projects
					.Where(x => x.ID == smartSearch.Project.ID)
					.FirstOrDefault();
			}
			else
			{
				// This is null when there are no projects.
				this.SelectedProject = this.Projects
					.FirstOrDefault();
			}
		}

		async Task INavigateTo<DashboardSmartSearch>.OnNavigate(DashboardSmartSearch smartSearch)
		{
			this.Edit(smartSearch);
		}
		#region Overrides
		/// <summary>
		/// With no project selected, Project is cleared and ClientSmartSearchID is reset to 0.
		/// </summary>
		protected override async Task Save()
		{
			var i = this._Model;

			i.Project = this.SelectedProject == null ? null : this.SelectedProject.Model;
			
			i.ClientSmartSearchID = this.SelectedProject == null ? 0 : this.SelectedProject.SelectedSmartSearchID;

			await this._DashboardService.SaveSmartSearchAsync(i);
		}
		#endregion Overrides
	}
}
