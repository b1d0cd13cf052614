/*
 * Builds a dashboard tile's view state from its model and keeps an aggregated result list up to
 * date. Results from child tiles and from the tile's smart searches are grouped by name into
 * Results. Results is rebuilt whenever a child tile's results or the smart search set change, and
 * each entry gets a share of the total plus start and end angles. A rename finished while editing,
 * or any change to Order, triggers SaveCommand, which copies the values to the model and saves it
 * through the dashboard service.
 */
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Threading.Tasks;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;
using DynamicData.Binding;

namespace ixdeMex.Launcher.ViewModels
{
    public class DashboardTileViewModel : DashboardItemParentViewModelBase
    {
        private readonly IDashboardService _DashboardService;



        private bool _HasResults;
        private bool _HasResultsCount;


        public DashboardTileViewModel
        (
             IDashboardService dashboardService
            ,ILiveProjectProxyManager liveProjectServiceManager
            ,ISchedulerProvider schedulerProvider
            ,DashboardTile model
        ) : base(dashboardService, liveProjectServiceManager, schedulerProvider, model.Dashboard, model)
        {
            _DashboardService = dashboardService;

            Model           = model;   
            ID              = model.ID;
            Name            = model.Name;
            Order           = model.Order;
            SaveCommand     = ObservableCommand.Create(SaveAsync).DisposeWith(this);
            ViewChildrenCommand = ObservableCommand.Create().DisposeWith(this);

            // Auto-save: each signal from WhenRequiresSave runs SaveCommand through TryExecute.
            WhenRequiresSave.Subscribe
            (
                _ =>
                {
                    SaveCommand.TryExecute();
                }
            ).DisposeWith(this);

            // StartWithUnit makes UpdateResults run once at construction, before any child or
            // smart search change arrives.
            WhenTileResultsUpdated
            .Merge(WhenSmartSearchesUpdated)
            .StartWithUnit()
            .Subscribe
            (
                x =>
                {
                    UpdateResults();
                }
            ).DisposeWith(this);

            // HasResults is set in Do before HasResultsCount in Subscribe; entries that all have
            // Count 0 give HasResults true but HasResultsCount false.
            Results
            .WhenCollectionChanged()
            .Do
            (
                _ =>
                {
                    HasResults = Results.Count > 0;
                }
            ).Subscribe
            (
                _ =>
                {
                    HasResultsCount 
                        = Results
                          .Sum(x => x.Count) > 0;
                } 
            ).DisposeWith(this);
        }

        public ObservableCollectionExtended<DashboardAggregateResultViewModel> Results
        {
            get;
            private set;
        } = new ObservableCollectionExtended<DashboardAggregateResultViewModel>();

        public IObservable<DashboardTileViewModel> WhenViewTile
        {
            get
            {
                // Switch drops the subscriptions to the previous tile set whenever Tiles changes,
                // so only tiles currently in the collection can raise view requests; StartWithUnit
                // subscribes to the initial tiles at once.
                var onTileChildrenOpened 
                    = Tiles
                      .WhenCollectionChanged()
                      .ToUnit()
                      .StartWithUnit()
                      .Select
                      (
                          _ =>
                          {
                              return Tiles.Select(x => x.WhenViewTile).Merge();
                          }
                      ).Switch();

                // Emits this tile when its own ViewChildrenCommand completes, or whichever
                // descendant tile a child reports.
                return
                    Observable
                    .Merge
                    (
                        ViewChildrenCommand
                        .WhenCompleted()
                        .Select(_ => this)
                   ,    onTileChildrenOpened
                    );
            }
        }

        protected IObservable<Unit> WhenTileResultsUpdated
        {
            get
            {
                return Tiles.WhenCollectionChanged().Select(_ => Tiles.Select(x => x.WhenResultsUpdated).Merge()).Switch();
            }
        }


        protected IObservable<Unit> WhenResultsUpdated
        {
            get
            {
                return Results.WhenCollectionChanged().ToUnit();
            }
        }


        protected IObservable<Unit> WhenSmartSearchesUpdated
        {
            get
            {
                // Fires when a smart search in the current collection reports an update or when
                // the collection itself changes; Switch resubscribes to the new members after each
                // change.
                var smartSearchCollectionChange = SmartSearches.WhenCollectionChanged();

                var onSmartSearchUpdated =
                    smartSearchCollectionChange
                    .Select(_ => SmartSearches.Select(x => x.WhenUpdated).Merge())
                    .Switch();

                var onCollectionChange =
                    smartSearchCollectionChange.ToUnit();

                return onSmartSearchUpdated.Merge(onCollectionChange);
            }
        }


        public IObservableCommand SaveCommand
        {
            get;
            private set;
        }

        public IObservableCommand ViewChildrenCommand
        {
            get;
            private set;
        }

        public virtual IObservable<Unit> WhenRequiresSave
        {
            get 
            {
                // The false argument suppresses the initial value, so nothing fires at
                // construction; a rename counts only once IsEditing turns false, and null and
                // empty names compare equal.
                return
                    Observable
                    .Merge
                    (
                        this.WhenValueChanged(x => x.IsEditing, false)
                        .Where(x => !x && (Name??"") != (Model.Name??"")).ToUnit()
                   ,    this.WhenValueChanged(x => x.Order, false).ToUnit()
                    ); 
            }
        }
        

        public DashboardTile Model
        {
            get;
            private set;
        }



        public bool HasResults
        {
            get => _HasResults;
            private set => this.SetValue(ref _HasResults, value);
        }


        public bool HasResultsCount
        {
            get => _HasResultsCount;
            private set => this.SetValue(ref _HasResultsCount, value);
        }




        private async Task SaveAsync()
        {
            // An empty name is not kept: Name reverts to the model's name, and the model is still
            // saved below.
            if(string.IsNullOrEmpty(Name))
            {
                Name = Model.Name;
            }
            else if((Name ?? "") != (Model.Name ?? ""))
            {
                Model.Name = Name;
            }


            if(Order != Model.Order)
            {
                Model.Order = Order;
            }

            await _DashboardService.SaveTileAsync(Model, true);
        }

        private void UpdateResults()
        {
            // Child tile results and this tile's smart searches are merged and grouped by Name,
            // one aggregate per name, ordered by descending Count, then replace the contents of
            // Results.
            Tiles
            .SelectMany(x => x.Results)
            .Cast<IDashboardSmartSearchResult>()
            .Concat(SmartSearches.Cast<IDashboardSmartSearchResult>())
            .GroupBy(x => x.Name)
            .Select(x => new DashboardAggregateResultViewModel(x))
            .OrderByDescending(x => x.Count)
            .PopulateCollection(Results);


            var count = Results.Sum(x => x.Count);
            double angle = 0d;
            foreach (var res in Results)
            {
                // Angles are in degrees, starting at 90 and decreasing by each share of 360; a
                // zero total gives every entry Percent 0. With counts 3 and 1 (total 4), the first
                // gets Percent 0.75, StartAngle 90 and EndAngle -180; the second runs from -180 to
                // -270.
                res.StartAngle = 90d - angle * 360d;
                res.Percent = count == 0 ? 0 : ((double)res.Count / (double)count);
                angle += res.Percent;
                res.EndAngle = 90d - angle * 360d;
            }
        }
    }
}
