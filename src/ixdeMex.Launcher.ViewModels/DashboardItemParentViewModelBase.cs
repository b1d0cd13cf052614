/*
 * Serves as the base for one dashboard level, which lists the tiles and smart searches whose
 * dashboard matches and whose parent tile is either the same or null on both sides. The
 * constructor creates load, add and delete commands, forwards navigation requests from children,
 * and then runs the load immediately. Loading connects to the service's tile and smart search
 * sources and binds filtered, sorted child view models into Tiles and SmartSearches on the main
 * thread. Add and delete act only through the service, so the bound collections change when the
 * service sources report the change.
 */
namespace ixdeMex.Launcher.ViewModels
{
    using ixdeMex.Framework.Core.Collections;
    using ixdeMex.Framework.Core.Data;
    using ixdeMex.Framework.Core.MVVM;
    using ixdeMex.Launcher.Services;
    using DynamicData;
    using DynamicData.Binding;
    using System;
    using System.Reactive;
    using System.Reactive.Disposables;
    using System.Reactive.Linq;
    using System.Threading.Tasks;

    public abstract class DashboardItemParentViewModelBase : DashboardItemViewModelBase
    {
        #region Fields

        private readonly IDashboardService _DashboardService;
        private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
        private readonly ISchedulerProvider _SchedulerProvider;

        private bool _IsLoaded;
        private DashboardTileViewModel _SelectedTile;

        #endregion

        #region Constructors

        public DashboardItemParentViewModelBase(IDashboardService dashboardService, ILiveProjectProxyManager liveProjectServiceManager, ISchedulerProvider schedulerProvider, Dashboard dashboard, DashboardTile parentTile)
        {
            this._DashboardService = dashboardService;
            this._LiveProjectServiceManager = liveProjectServiceManager;
            this._SchedulerProvider = schedulerProvider;

            this.Dashboard = dashboard;
            this.ParentTile = parentTile;

            // LoadCommand is enabled only while IsLoaded is false. Passing true to
            // WhenValueChanged emits the current value at once, so the command starts out enabled.
            this.LoadCommand = this.CreateCommand(() => this.LoadAsync(), this.WhenValueChanged(x => x.IsLoaded, true).Select(x => !x)).DisposeWith(this);
            this.AddTileCommand = this.CreateCommand(() => this.AddTileAsync()).DisposeWith(this);
            this.AddSmartSearchCommand = this.CreateCommand(() => this.AddSmartSearchAsync()).DisposeWith(this);

            // Navigation requests from any tile or smart search are passed to this level's own
            // Navigate.
            this.Tiles.WhenCollectionItemNavigationRequested().Merge(this.SmartSearches.WhenCollectionItemNavigationRequested()).Subscribe(x => this.Navigate(x)).DisposeWith(this);
            // When a child's DeleteCommand completes, that child is deleted through the service.
            // SelectMany lets several deletes run at the same time.
            this.Tiles.WhenCollectionItemCommandCompleted(x => x.DeleteCommand).SelectMany(x => this.DeleteTileAsync(x)).Subscribe().DisposeWith(this);
            this.SmartSearches.WhenCollectionItemCommandCompleted(x => x.DeleteCommand).SelectMany(x => this.DeleteSmartSearchAsync(x)).Subscribe().DisposeWith(this);

            // The first load runs from within the constructor. Dashboard and ParentTile must
            // already be assigned at this point, because the load filter reads them.
            this.LoadCommand.TryExecute();

            Disposable.Create(() => { }).DisposeWith(this);
        }

        #endregion

        #region Properties

        public Dashboard Dashboard { get; private set; }

        public DashboardTile ParentTile { get; private set; }

        public IObservableCommand LoadCommand { get; private set; }

        public ObservableCollectionExtended<DashboardTileViewModel> Tiles { get; private set; } = new ObservableCollectionExtended<DashboardTileViewModel>();

        public ObservableCollectionExtended<DashboardSmartSearchViewModel> SmartSearches { get; private set; } = new ObservableCollectionExtended<DashboardSmartSearchViewModel>();

        public IObservableCommand AddTileCommand { get; private set; }

        public IObservableCommand AddSmartSearchCommand { get; private set; }

        public bool IsLoaded
        {
            get => this._IsLoaded;
            private set => this.SetValue(ref this._IsLoaded, value);
        }

        public DashboardTileViewModel SelectedTile
        {
            get => this._SelectedTile;
            set => this.SetValue(ref this._SelectedTile, value);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Each pipeline keeps only this level's children, wraps them in view models, sorts them by
        /// Order from highest to lowest, and binds them on the main thread. DisposeMany disposes a
        /// child view model when it leaves the set, and both subscriptions are tied to this
        /// object's lifetime.
        /// </summary>
        private async Task LoadAsync()
        {
            (await this._DashboardService.GetTilesAsync()).Connect()
                                                          .Filter(x => this.IsChild(x.Dashboard, x.ParentTile))
                                                          .Transform(x => new DashboardTileViewModel(this._DashboardService, this._LiveProjectServiceManager, this._SchedulerProvider, x))
                                                          .Sort(SortExpressionComparer<DashboardTileViewModel>.Descending(x => x.Order))
                                                          .ObserveOn(this._SchedulerProvider.MainThread)
                                                          .Bind(this.Tiles)
                                                          .DisposeMany()
                                                          .Subscribe().DisposeWith(this);

            (await this._DashboardService.GetSmartSearchesAsync()).Connect()
                                                          .Filter(x => this.IsChild(x.Dashboard, x.ParentTile))
                                                          .Transform(x => new DashboardSmartSearchViewModel(this._DashboardService, this._LiveProjectServiceManager, x))
                                                          .Sort(SortExpressionComparer<DashboardSmartSearchViewModel>.Descending(x => x.Order))
                                                          .ObserveOn(this._SchedulerProvider.MainThread)
                                                          .Bind(this.SmartSearches)
                                                          .DisposeMany()
                                                          .Subscribe().DisposeWith(this);

            // IsLoaded is set only after both sources are bound. If either await throws, it stays
            // false and LoadCommand remains enabled.
            this.IsLoaded = true;
        }

        /// <summary>
        /// A matching dashboard ID is required, and then the parent tiles must both be null or
        /// share an ID. For example, an item on dashboard 4 with no parent matches the root level
        /// of dashboard 4 but not a level under tile 9.
        /// </summary>
        private bool IsChild(Dashboard dashboard, DashboardTile parentTile)
        {
            if (dashboard == null)
            {
                return false;
            }

            if (dashboard.ID != this.Dashboard.ID)
            {
                return false;
            }

            if (parentTile == null && this.ParentTile == null)
            {
                return true;
            }

            if (parentTile == null || this.ParentTile == null)
            {
                return false;
            }

            return parentTile.ID == this.ParentTile.ID;
        }

        /// <summary>
        /// The new tile is not put into Tiles here. It appears there once the service's tile source
        /// includes it and it passes the IsChild filter.
        /// </summary>
        private async Task AddTileAsync()
        {
            var item = new DashboardTile
                       {
                           Name = "New Tile",
                           Dashboard = this.Dashboard,
                           ParentTile = this.ParentTile
                       };

            await this._DashboardService.SaveTileAsync(item);
        }

        /// <summary>
        /// The new smart search likewise reaches SmartSearches through the service's smart search
        /// source, not by being added directly.
        /// </summary>
        private async Task AddSmartSearchAsync()
        {
            var item = new DashboardSmartSearch
                       {
                           Name = "New Smart Search",
                           Dashboard = this.Dashboard,
                           ParentTile = this.ParentTile
                       };

            await this._DashboardService.SaveSmartSearchAsync(item);
        }

        /// <summary>
        /// Failures are caught and shown as a Notification. An exception escaping here would end
        /// the constructor's delete subscription, and later deletes would then be ignored.
        /// </summary>
        private async Task DeleteTileAsync(DashboardTileViewModel tile)
        {
            try
            {
                await this._DashboardService.DeleteTileAsync(tile.Model.ID);
            }
            catch (Exception s)
            {
                this.Notification = new NotificationMessage(s);
            }
        }

        /// <summary>
        /// Errors are handled the same way as in DeleteTileAsync, which keeps the smart search
        /// delete subscription alive.
        /// </summary>
        private async Task DeleteSmartSearchAsync(DashboardSmartSearchViewModel smartSearch)
        {
            try
            {
                await this._DashboardService.DeleteSmartSearchAsync(smartSearch.Model.ID);
            }
            catch (Exception s)
            {
                this.Notification = new NotificationMessage(s);
            }
        }

        #endregion
    }
}
