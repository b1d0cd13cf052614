/*
 * Shows the stored dashboards as a sorted list of DashboardSummaryViewModel items and keeps the
 * service in step with edits made in that list. Loading subscribes to the service's dashboard set.
 * Each item is wrapped in a summary view model, the list is sorted by Order, and it is bound into
 * Dashboards on the main thread. The subscriptions set up in the constructor react to the bound
 * collection: leaving edit mode saves the name, a completed DeleteCommand deletes through the
 * service, the first item is selected when nothing is, and item navigation requests are forwarded.
 * AddDashboardAsync only saves a new model and never touches Dashboards itself.
 */
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Threading.Tasks;
using System.Diagnostics.CodeAnalysis;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Launcher.Services;
using DynamicData;
using DynamicData.Binding;

namespace ixdeMex.Launcher.ViewModels
{
    public class DashboardPageViewModel : LauncherSectionViewModelBase 
    {
        #region Fields

        /// <summary>
        /// Passed on to every DashboardSummaryViewModel created during loading, as well as used
        /// here for save and delete.
        /// </summary>
        private readonly IDashboardService _DashboardService;
        private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
        private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;
        /// <summary>
        /// Backing field for SelectedDashboard. The Bind call in LoadDashboardsAsync is given this
        /// property, and the handler at the collection-changed subscription fills it when it is
        /// null.
        /// </summary>
        private DashboardSummaryViewModel _SelectedDashboard;

        #endregion

        #region Constructors

        /// <summary>
        /// All three dependencies are checked up front because the commands and subscriptions below
        /// use them as soon as events arrive.
        /// </summary>
        public DashboardPageViewModel(IDashboardService dashboardService,
            ILiveProjectProxyManager liveProjectServiceManager,
            System.Reactive.ISchedulerProvider schedulerProvider)
        {
            if (dashboardService == null)
                throw new ArgumentNullException(nameof(dashboardService));
            if (liveProjectServiceManager == null)
                throw new ArgumentNullException(nameof(liveProjectServiceManager));
            if (schedulerProvider == null)
                throw new ArgumentNullException(nameof(schedulerProvider));

            _DashboardService = dashboardService;
            _LiveProjectServiceManager = liveProjectServiceManager;
            _SchedulerProvider = schedulerProvider;

            //  load commands
            LoadDashboardsCommand = this.CreateCommand(LoadDashboardsAsync,
                    this.WhenValueChanged(x => x.IsLoaded)
                        .Select(x => !x))
                .DisposeWith(this);

            // Has no can-execute condition, so a dashboard can be added at any time, even before
            // loading.
            AddDashboardCommand = this.CreateCommand(AddDashboardAsync)
                .DisposeWith(this);

            //  wire-up events
            Dashboards.WhenCollectionChanged()
                .Select(x => x.Sender.Select(y => y.WhenValueChanged(z => z.IsEditing, false).Select(z => y))
                    .Merge())
                .Switch()
                .Where(x => !x.IsEditing)
                .SelectMany(x => SaveDashboardNameAsync(x))
                .Subscribe()
                .DisposeWith(this);

            // Each time an item's DeleteCommand completes, that item's dashboard is deleted
            // through the service.
            Dashboards.WhenCollectionItemCommandCompleted(x => x.DeleteCommand)
                .SelectMany(x => DeleteDashboardAsync(x))
                .Subscribe()
                .DisposeWith(this);

            // Whenever the collection changes while nothing is selected, the first item is picked.
            // On an empty list this is null, so the next change tries again.
            Dashboards.WhenCollectionChanged()
                .Where(_ => SelectedDashboard == null)
                .Subscribe(_ => SelectedDashboard = Dashboards.FirstOrDefault())
                .DisposeWith(this);

            // Navigation requested by any item is routed through this page's Navigate.
            Dashboards.WhenCollectionItemNavigationRequested()
                .Subscribe(x => Navigate(x))
                .DisposeWith(this);

            //  set title
            Title = Labels.Dashboard;
        }

        #endregion

        #region Commands

        /// <summary>
        /// Can run only while IsLoaded is false, per the condition given at construction.
        /// </summary>
        public IObservableCommand LoadDashboardsCommand { get; private set; }

        public IObservableCommand AddDashboardCommand { get; private set; }

        #endregion

        #region Models

        [SuppressMessage("Usage", "CA2227:Collection properties should be read only", Justification = "Required for XAML")]
        public ObservableCollectionExtended<DashboardSummaryViewModel> Dashboards { get; private set; } = 
            new ObservableCollectionExtended<DashboardSummaryViewModel>();

        /// <summary>
        /// Settable from the view. It is also passed to Bind and set automatically on collection
        /// changes.
        /// </summary>
        public DashboardSummaryViewModel SelectedDashboard
        {
            get => _SelectedDashboard;
            set => this.SetValue(ref _SelectedDashboard, value);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Loading goes through the command so its can-execute condition applies on every
        /// navigation.
        /// </summary>
        public async override Task OnNavigate()
        {
            await LoadDashboardsCommand.TryExecuteAsync();
        }

        /// <summary>
        /// Each call adds another subscription that lives as long as this page. Orders 1, 3, 2 come
        /// out as 3, 2, 1. ObserveOn puts Bind's updates to Dashboards on the main thread.
        /// DisposeMany disposes summary view models as they leave the set.
        /// </summary>
        private async Task LoadDashboardsAsync()
        {
            var dashboards = await _DashboardService.GetDashboardsAsync();

            dashboards.Connect()
                .Transform(x => new DashboardSummaryViewModel(_DashboardService, _LiveProjectServiceManager, _SchedulerProvider, x))
                .Sort(SortExpressionComparer<DashboardSummaryViewModel>.Descending(x => x.Order))
                .ObserveOn(_SchedulerProvider.MainThread)
                .Bind(Dashboards, this, x => x.SelectedDashboard)
                .DisposeMany()
                .Subscribe()
                .DisposeWith(this);
        }

        /// <summary>
        /// The new dashboard is saved with false as the second argument, while renames pass true.
        /// </summary>
        private async Task AddDashboardAsync()
        {
            var model = new Dashboard { Name = "New Dashboard"};
            await _DashboardService.SaveDashboardAsync(model, false);
        }

        /// <summary>
        /// Runs when an item's IsEditing turns false. The watch starts with no initial value and is
        /// rebuilt over all items on every collection change. A blank name such as "" reverts to
        /// the model's "Sales" and nothing is saved. If "Ops" is entered and the save throws, both
        /// model and item go back to "Sales".
        /// </summary>
        private async Task SaveDashboardNameAsync(DashboardSummaryViewModel dashboard)
        {
            string previousName = null;
            try
            {
                if (string.IsNullOrWhiteSpace(dashboard.Name))
                {
                    dashboard.Name = dashboard.Model.Name;
                    return;
                }

                // The name is captured only after the blank check, so the catch restores only when
                // a save was attempted.
                previousName = dashboard.Model.Name;
                dashboard.Model.Name = dashboard.Name;
                await _DashboardService.SaveDashboardAsync(dashboard.Model, true);
            }
            catch (Exception)
            {
                // The save failed, so the model and the edit go back to the stored name.
                if (previousName != null)
                {
                    dashboard.Model.Name = previousName;
                    dashboard.Name = previousName;
                }
            }
        }

        /// <summary>
        /// Exceptions are caught here so that a failed delete does not end the SelectMany
        /// subscription that calls this method; no message is shown.
        /// </summary>
        private async Task DeleteDashboardAsync(DashboardSummaryViewModel dashboard)
        {
            try
            {
                await _DashboardService.DeleteDashboardAsync(dashboard.Model.ID);
            }
            catch (Exception)
            {
            }
        }

        #endregion
    }
}
