/*
 * Backs a dashboard tile that shows a saved smart search. It copies name, colour and order from
 * the model and offers commands to open the settings dialog, to save, and to fetch the result
 * count. Edits save themselves: WhenRequiresSave triggers SaveCommand. WhenUpdated reports changes
 * to the name, colour or count.
 */
namespace ixdeMex.Launcher.ViewModels
{
	using System;
	using System.ComponentModel;
	using System.Linq;
	using System.Reactive;
	using System.Reactive.Linq;
	using System.Threading.Tasks;
	using ixdeMex.Framework.Comms;
	using ixdeMex.Framework.Core.MVVM;
	using ixdeMex.Framework.Core.Navigation;
	using ixdeMex.Framework.Core.Collections;
	using ixdeMex.Framework.Core.Media;
	using ixdeMex.Launcher.Services;
	using DynamicData.Binding;

	public class DashboardSmartSearchViewModel
		: DashboardItemViewModelBase
		, IDashboardSmartSearchResult
		, INotifyPropertyChanged
	{
		private readonly IDashboardService _DashboardService;
		private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
		public DashboardSmartSearchViewModel(IDashboardService dashboardService, ILiveProjectProxyManager liveProjectServiceManager, DashboardSmartSearch model)
		{
			this._DashboardService = dashboardService;
			this._LiveProjectServiceManager = liveProjectServiceManager;

			this.Model = model;
			this.ID = model.ID;
			this.Name = model.Name;
			this.Order = model.Order;
			// An empty or null model colour falls back to the first palette colour.
			this.Color = String.IsNullOrEmpty(model.Color) ? this.AvailableColors.First() : model.Color;

			// Commands
			this.EditCommand = ObservableCommand
				.Create(() =>
				{
					this.Navigate<DashboardSmartSearchSettingsPageViewModel, DashboardSmartSearch>(NavigationType.Dialog, model);
				})
				.DisposeWith(this);

			this.SaveCommand = ObservableCommand
				.Create(this.SaveAsync)
				.DisposeWith(this);


			this.UpdateCountCommand = ObservableCommand
				.Create(this.UpdateCountAsync)
				.DisposeWith(this);

			// Update when require save
			this.WhenRequiresSave
				.Subscribe(_ => this.SaveCommand.TryExecute())
				.DisposeWith(this);

			// The count is fetched only for a smart search that has both a project and a positive
			// ID. Otherwise Count stays 0.
			if (model.Project != null && model.ClientSmartSearchID > 0)
			{
				this.UpdateCountCommand.TryExecute();
			}
		}
		public IObservable<Unit> WhenUpdated
		{
			get
			{
				// This emits Unit when Name, Color or Count changes, so listeners can refresh.
				return this.WhenChanged(
					x => x.Name,
					x => x.Color,
					x => x.Count,
					(x, name, color, count) => Unit.Default
				);
			}
		}
		public virtual IObservable<Unit> WhenRequiresSave
		{
			get
			{
				// The name branch fires only when IsEditing turns false and the name differs from
				// the model, with null treated as empty. The initial IsEditing value is not
				// emitted. The Color/Order branch drops its first emission with Skip(1), so only
				// later changes save.
				return Observable.Merge(
					this.WhenValueChanged(x => x.IsEditing, false)
						.Where(x=>!x)
						.Where(x=> ((Name ?? "") != (this.Model.Name ?? "")))
						.ToUnit(),
					this.WhenChanged(
						x => x.Color,
						x => x.Order,
						(x, color, order) => Unit.Default
					)
					.Skip(1)
				);
			}
		}

		public string[] AvailableColors
		{
			get
			{
				return HexColorPalettes.MaterialDark;
			}
		}
		public IObservableCommand EditCommand { get; private set; }
		public IObservableCommand SaveCommand { get; private set; }
		public IObservableCommand UpdateCountCommand { get; private set; }

		public DashboardSmartSearch Model { get; private set; }
		public new string Name
		{
			get { return base.Name; }
			set
			{
				base.Name = value;
			}
		}
		private string _Color;
		public string Color
		{
			get { return this._Color; }
			set
			{
				this.SetValue(ref this._Color, value);
			}
		}
		private int _Count;
		public int Count
		{
			get { return this._Count; }
			private set
			{
				this.SetValue(ref this._Count, value);
			}
		}

		private bool _NoDataSource;
		public bool NoDataSource { get { return this._NoDataSource; } private set { this.SetValue(ref this._NoDataSource, value); } }

		/// <summary>
		/// Only changed values are copied to the model. An empty name is rejected by restoring the
		/// model's name: Name "" with model name "Sales" leaves Name as "Sales". Colours are
		/// compared with null treated as empty.
		/// </summary>
		private async Task SaveAsync()
		{
			// Update name
			if (String.IsNullOrEmpty(this.Name))
			{
				this.Name = this.Model.Name;
			}
			else if (Name != this.Model.Name)
			{
				this.Model.Name = this.Name;
			}

			// Update theme
			if ((this.Color ?? "") != (this.Model.Color ?? ""))
			{
				this.Model.Color = this.Color;
			}

			// Update order
			if (this.Order != this.Model.Order)
			{
				this.Model.Order = this.Order;
			}

			await this._DashboardService.SaveSmartSearchAsync(this.Model, true);
		}


		private async Task UpdateLiveProjectAsync()
		{
			await this._LiveProjectServiceManager.GetLiveProjectAsync(this.Model.Project.ID);
		}

		/// <summary>
		/// This asks the live project proxy for the model's project, so Model.Project must be set.
		/// It then stores that project's count for ClientSmartSearchID.
		/// </summary>
		private async Task UpdateCountAsync()
		{
			var i = await this._LiveProjectServiceManager.GetLiveProjectAsync(this.Model.Project.ID);
			var j = await i.GetSmartSearchResultsCountAsync(this.Model.ClientSmartSearchID, "Sensors");
			this.Count = j;
		}
	}
}
