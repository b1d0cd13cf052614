/*
 * Lists the application versions held locally, for the settings page. Navigating runs
 * LoadVersionsCommand, which asks the version service for a change-tracked list and binds it into
 * Versions through DynamicData, as CachedVersionViewModel items delivered on the main thread. A
 * SerialDisposable holds the current binding, so a reload drops the old binding before the new one
 * starts.
 */
using ixdeMex.Launcher.Services;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.Linq;
using ixdeMex.Framework.Core.MVVM;
using DynamicData;
using DynamicData.Binding;
using System;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Threading.Tasks;
using System.ComponentModel.DataAnnotations;
using System.Reactive.Disposables;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

namespace ixdeMex.Launcher.ViewModels
{
    public class SettingsPageViewModel : LauncherSectionViewModelBase
    {
        private readonly IVersionService _VersionService;
        private readonly ISchedulerProvider _SchedulerProvider;
        /// <summary>
        /// Holds the one live binding into Versions. Assigning a new subscription disposes the
        /// previous one, and the page disposes it along with itself.
        /// </summary>
        private readonly SerialDisposable _VersionsBinding = new SerialDisposable();

        public ObservableCollectionExtended<CachedVersionViewModel> Versions { get; private set; } = new ObservableCollectionExtended<CachedVersionViewModel>();

        public SettingsPageViewModel(IVersionService versionService, ISchedulerProvider schedulerProvider) : base()
        {
            _VersionService = versionService ?? throw new ArgumentNullException(nameof(versionService));
            _SchedulerProvider = schedulerProvider ?? throw new ArgumentNullException(nameof(schedulerProvider));

            LoadVersionsCommand = this.CreateCommand(LoadVersionsAsync).DisposeWith(this);
            _VersionsBinding.DisposeWith(this);

            Title = Labels.Settings;
        }

        private IObservableCommand LoadVersionsCommand { get; set; }

        public override async Task OnNavigate()
        {
            await LoadVersionsCommand.TryExecuteAsync();
        }

        private async Task LoadVersionsAsync()
        {
            var list = await _VersionService.GetVersionsAsync();
            // Every list fetched is tied to the page's lifetime, so a reload does not release the
            // earlier list.
            list.DisposeWith(this);

            // Disposing the old binding first runs its Finally, which clears Versions. Without
            // this step, the new subscription would fill Versions before the old binding's Finally
            // cleared it.
            _VersionsBinding.Disposable = null;
            // Each version becomes a new CachedVersionViewModel. ObserveOn moves the changes to
            // the main thread before Bind touches the collection the view uses.
            _VersionsBinding.Disposable = list
                .Connect()
                .Transform(x => new CachedVersionViewModel(x))
                .ObserveOn(_SchedulerProvider.MainThread)
                .Bind(Versions)
                .Finally(() => Versions.Clear())
                .Subscribe();
        }
    }
}
