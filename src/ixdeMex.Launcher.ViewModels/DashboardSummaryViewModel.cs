/*
 * Top-level dashboard view model. It copies ID, name and order from the Dashboard and passes null
 * as the parent to the base. Whenever Tiles changes, it resubscribes to the merged WhenViewTile
 * streams of the current tiles; Switch drops the old subscription. Every tile they emit is
 * recorded through HistoryManager.ViewItem.
 */
namespace ixdeMex.Launcher.ViewModels
{
	using System;
	using System.Linq;
	using System.Reactive;
	using System.Reactive.Linq;
	using ixdeMex.Framework.Comms;
	using ixdeMex.Framework.Core.MVVM;
	using ixdeMex.Framework.Core.Navigation;
	using ixdeMex.Launcher.Services;
	using ixdeMex.Framework.Core.Collections;

	public class DashboardSummaryViewModel : DashboardItemParentViewModelBase
	{
		public DashboardSummaryViewModel(IDashboardService dashboardService, ILiveProjectProxyManager liveProjectServiceManager, System.Reactive.ISchedulerProvider schedulerProvider, Dashboard model)
			: base(dashboardService, liveProjectServiceManager, schedulerProvider, model, null)
		{
			this.Model = model;

			this.ID = model.ID;
			this.Name = model.Name;
			this.Order = model.Order;
			
			// This is assigned before the Tiles subscription below, because that subscription's
			// handler calls ViewItem on it.
			this.HistoryManager = new HistoryNavigationViewModel<DashboardItemParentViewModelBase>(this)
				.DisposeWith(this);

			// View selected tile when changed
			this.Tiles
				.WhenCollectionChanged()
				.Select(_=> Observable.Merge(this.Tiles.Select(x=>x.WhenViewTile)))
				.Switch()
				.Subscribe(tile=> this.HistoryManager.ViewItem(tile))
				.DisposeWith(this);
			;
		}
		public Dashboard Model { get; private set; }
		public HistoryNavigationViewModel<DashboardItemParentViewModelBase> HistoryManager { get; private set; }
		#region Nested Types
		#endregion Nested Types
	}
}
