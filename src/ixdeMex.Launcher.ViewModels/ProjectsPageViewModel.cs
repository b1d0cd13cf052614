/*
 * View model for the launcher's projects page. On navigation it loads folders and projects from
 * the projects service into two bound collections, wrapping each model in a summary view model
 * sorted by descending Order. The selected folder filters the project list, and clearing it shows
 * every project. When a folder leaves editing mode, its new name is saved. Each change to the
 * project list retries every project's load command. Commands and subscriptions are disposed
 * together with the view model.
 */
using ixdeMex.Framework.Core;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;
using DynamicData;
using DynamicData.Binding;
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Threading.Tasks;

namespace ixdeMex.Launcher.ViewModels
{
	public class ProjectsPageViewModel
		: LauncherSectionViewModelBase
	{
		#region Private Members
		private readonly IProjectsService _ProjectsService;
		private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
		private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;
		#endregion

		#region Public Properties
		public ObservableCollectionExtended<ProjectFolderSummaryViewModel> Folders { get; private set; } = new ObservableCollectionExtended<ProjectFolderSummaryViewModel>();
		public ObservableCollectionExtended<ProjectSummaryViewModel> Projects { get; private set; } = new ObservableCollectionExtended<ProjectSummaryViewModel>();
		#endregion

		#region Public Commands
		public IObservableCommand AllProjectsCommand { get; private set; }
		public IObservableCommand AddFolderCommand { get; private set; }
		public IObservableCommand LoadFoldersCommand { get; private set; }
		public IObservableCommand AddProjectCommand { get; private set; }
		#endregion

		#region Public Bindings
		/// <summary>
		/// Null means no folder filter: all projects are listed and new projects get no folder.
		/// </summary>
		private ProjectFolderSummaryViewModel _SelectedFolder;
		public ProjectFolderSummaryViewModel SelectedFolder
		{
			get { return _SelectedFolder; }
			set
			{
				this.SetValue(ref _SelectedFolder, value);
			}
		}
		#endregion

		#region Constructors
		public ProjectsPageViewModel(IProjectsService projectsService, ILiveProjectProxyManager liveProjectServiceManager, System.Reactive.ISchedulerProvider schedulerProvider)
		{
			#region Validation
			if (projectsService == null)
				throw new ArgumentNullException(nameof(projectsService));
			if (liveProjectServiceManager == null)
				throw new ArgumentNullException(nameof(liveProjectServiceManager));
			if (schedulerProvider == null)
				throw new ArgumentNullException(nameof(schedulerProvider));
			#endregion

			// setup dependencies
			{
				_ProjectsService = projectsService;
				_LiveProjectServiceManager = liveProjectServiceManager;
				_SchedulerProvider = schedulerProvider;
			}

			// Enabled only while a folder is selected; clearing the selection switches the project
			// filter back to accepting everything.
			this.AllProjectsCommand = this
				.CreateCommand(() =>
				{
					this.SelectedFolder = null;
				},
				this.WhenValueChanged(x => x.SelectedFolder)
					.Select(x => x != null))
				.DisposeWith(this);

			this.AddFolderCommand = this.CreateCommand(() => AddFolderAsync()).DisposeWith(this);

			// Enabled only while IsLoaded is false, so a navigation after loading does not bind
			// the sources a second time.
			this.LoadFoldersCommand = this.CreateCommand(() => LoadFoldersAsync(),
				this.WhenValueChanged(x => x.IsLoaded)
					.Select(x => x == false))
				.DisposeWith(this);

			this.AddProjectCommand = this.CreateCommand(() => AddProject()).DisposeWith(this);

			// save folder name
			this.Folders
				.WhenCollectionChanged()
				.Select(x => x.Sender.Select(y => y.WhenValueChanged(z => z.IsEditing, false).Select(z => y)).Merge())
				.Switch()
				.Where(x => x.IsEditing == false)
				.SelectMany(x => SaveFolderNameAsync(x))
				.Subscribe()
				.DisposeWith(this);

			// listen to navigation requests
			this.Projects
				.WhenCollectionItemNavigationRequested()
				.Subscribe(x => Navigate(x))
				.DisposeWith(this);

			// auto-load live project
			this.Projects
				.WhenCollectionChanged()
				.SelectMany(x => this.Projects)
				.Subscribe(x => x.LoadCommand.TryExecute())
				.DisposeWith(this);

			// setup properties
			{
				this.Title = Labels.Projects;
			}
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Each navigation to the page attempts to load; the command's enabled state decides
		/// whether anything runs.
		/// </summary>
		public override async Task OnNavigate()
		{
			await this.LoadFoldersCommand.TryExecuteAsync();
		}
		#endregion

		#region Commands
		/// <summary>
		/// Order copies the highest existing Order, e.g. folders with 1 and 3 give 3, or 1 when
		/// there are none. Folders is not touched here; it only changes through the source bound in
		/// LoadFoldersAsync.
		/// </summary>
		private async Task AddFolderAsync()
		{
			// setup new folder
			ProjectFolder folder = new ProjectFolder()
			{
				Name = Labels.NewFolder,
				Order = this.Folders.Count > 0 ? this.Folders.Max(x => x.Order) : 1
			};

			// save it
			await _ProjectsService.SaveFolderAsync(folder, false);
		}

		private async Task LoadFoldersAsync()
		{
			// load folders
			{
				var folders = await _ProjectsService.GetFoldersAsync();

				// Changes are marshalled to the main thread before binding because the bound
				// collections feed the UI. The pipeline lives until the view model is disposed,
				// and DisposeMany disposes summary view models as they are removed.
				folders
					.Connect()
					.Transform(x => new ProjectFolderSummaryViewModel(_ProjectsService, x))
					.Sort(SortExpressionComparer<ProjectFolderSummaryViewModel>.Descending(x => x.Order), SortOptimisations.None, 100)
					.ObserveOn(_SchedulerProvider.MainThread)
					.Bind(this.Folders, this, x => x.SelectedFolder)
					.DisposeMany()
					.Subscribe()
					.DisposeWith(this);
			}

			// load projects
			{
				var projects = await _ProjectsService.GetProjectsAsync();

				// Each SelectedFolder change emits a new predicate, and the Filter below
				// re-evaluates every project against it.
				var projectFilter = this.WhenValueChanged(x => x.SelectedFolder)
					.Select(x => BuildProjectFilter(x));

				// The numbers passed to Sort and Bind are reset thresholds: change sets larger
				// than that are applied as a single reset rather than item by item.
				projects
					.Connect()
					.Transform(x => new ProjectSummaryViewModel(_ProjectsService, _LiveProjectServiceManager, _SchedulerProvider, x))
					.Sort(SortExpressionComparer<ProjectSummaryViewModel>.Descending(x => x.Order), SortOptimisations.None, 100)
					.Filter(projectFilter, true)
					.ObserveOn(_SchedulerProvider.MainThread)
					.Bind(this.Projects, 25)
					.DisposeMany()
					.Subscribe()
					.DisposeWith(this);
			}
		}

		/// <summary>
		/// With a folder whose ID is 7, only projects whose FolderID is 7 pass. The lambda reads
		/// folder.ID at call time.
		/// </summary>
		private Func<ProjectSummaryViewModel, bool> BuildProjectFilter(ProjectFolderSummaryViewModel folder)
		{
			if (folder == null)
				return (_) => true;
			return (x) => x.FolderID == folder.ID;
		}

		/// <summary>
		/// The settings dialog receives the selected folder's model, so the new project can be
		/// placed in that folder.
		/// </summary>
		private void AddProject()
		{
			// no selected folder
			if (SelectedFolder == null)
			{
				this.Navigate<ProjectSettingsPageViewModel>(NavigationType.Dialog);
			}
			// pass the folder
			else
			{
				this.Navigate<ProjectSettingsPageViewModel, ProjectFolder>(NavigationType.Dialog, SelectedFolder.Model);
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// A blank name restores the model's stored name and saves nothing. Exceptions are caught
		/// so that one failed save does not end the folder-name subscription that calls this
		/// method.
		/// </summary>
		private async Task SaveFolderNameAsync(ProjectFolderSummaryViewModel folder)
			{
				try
				{
					if (string.IsNullOrWhiteSpace(folder.Name))
					{
						folder.Name = folder.Model.Name;
						return;
					}

					folder.Model.Name = folder.Name;
					await _ProjectsService.SaveFolderAsync(folder.Model, true);
				}
				catch (Exception)
				{

				}
			}
		#endregion
	}
}
