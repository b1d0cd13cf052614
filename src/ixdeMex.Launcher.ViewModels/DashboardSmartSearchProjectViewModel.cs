/*
 * Represents one project entry and the smart searches it exposes over a live connection. The
 * constructor copies ID, Name and ProjectID from the model and creates a load command that can run
 * while IsLoaded is false. Loading gets the live project proxy for ID and mirrors its connection
 * status into IsConnected on the main thread. Each time the status reports Connected,
 * SmartSearches is filled from that proxy's summaries for ProjectID. IsLoaded is set once this
 * subscription exists, which disables the command.
 */
using DynamicData.Binding;
using ixdeMex.Framework.Core.MVVM;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading.Tasks;
using System.Reactive;
using System.Reactive.Linq;
using System.Reactive.Disposables;
using System;
using ixdeMex.Launcher.Services;

namespace ixdeMex.Launcher.ViewModels
{
    public class DashboardSmartSearchProjectViewModel : DisposableViewModel
    {
        #region Fields
        private readonly ILiveProjectProxyManager _LiveProjectServiceManager;
        private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;

        private bool _IsConnected;
        private bool _IsLoaded;
        private long _SelectedSmartSearchID;
        #endregion

        #region Constructors
        public DashboardSmartSearchProjectViewModel(
            ILiveProjectProxyManager liveProjectServiceManager,
            System.Reactive.ISchedulerProvider schedulerProvider,
            Project model)
        {
            // No null checks are made here; a null model fails at model.ID.
            _LiveProjectServiceManager = liveProjectServiceManager;
            _SchedulerProvider = schedulerProvider;

            //  models
            Model = model;
            ID = model.ID;
            Name = model.Name;
            ProjectID = model.ProjectID;

            //  commands

            LoadProjectCommand = this.CreateCommand(LoadProjectAsync, 
                    this.WhenValueChanged(x => x.IsLoaded)
                        .Select(x => !x))
                .DisposeWith(this);
        }
        #endregion

        #region Commands

        public IObservableCommand LoadProjectCommand { get; private set; }

        #endregion
        #region Models
        public Project Model { get; private set; }

        public long ID { get; private set; }

        public string Name { get; private set; }

        public long ProjectID { get; private set; }

        [SuppressMessage("Usage", "CA2227:Collection properties should be read only", Justification = "Required for XAML")]
        public ObservableCollectionExtended<DashboardSmartSearchRemoteViewModel> SmartSearches { get; private set; } =
            new ObservableCollectionExtended<DashboardSmartSearchRemoteViewModel>();

        public bool IsConnected
        {
            get => _IsConnected;
            private set => this.SetValue(ref _IsConnected, value);
        }

        public bool IsLoaded
        {
            get => _IsLoaded;
            private set => this.SetValue(ref _IsLoaded, value);
        }
               
        /// <summary>
        /// Freely settable; nothing in this class reads it.
        /// </summary>
        public long SelectedSmartSearchID
        {
            get => _SelectedSmartSearchID;
            set => this.SetValue(ref _SelectedSmartSearchID, value);
        }

        #endregion
        #region Methods
        private async Task LoadProjectAsync()
        {
            // The proxy is looked up by ID, while ProjectID is what the summaries query uses.
            var liveProject = await _LiveProjectServiceManager.GetLiveProjectAsync(ID);

            // Every Connected emission refetches summaries. For example, the sequence Connected,
            // Disconnected, Connected triggers two fetches, and IsConnected follows each value.
            liveProject.ObserveConnectionStatus
                .Select(x => x == LauncherConnectionStatus.Connected)
                .ObserveOn(_SchedulerProvider.MainThread)
                .Do(x => IsConnected = x)
                .Where(x => x == true)
                .SelectManyWrapException(_ => PopuplateSummariesAsync(liveProject))
                .NotifyOnException(this)
                .Subscribe()
                .DisposeWith(this);

            // Set as soon as the subscription is in place, before any summaries arrive.
            IsLoaded = true;
        }

        /// <summary>
        /// Each summary from the proxy is wrapped in a DashboardSmartSearchRemoteViewModel and
        /// handed to PopulateInto together with SmartSearches.
        /// </summary>
        private async Task PopuplateSummariesAsync(ILiveProjectProxy liveProject)
        {
            (await liveProject.GetSmartSearchSummariesAsync(ProjectID))
                .Select(model => new DashboardSmartSearchRemoteViewModel(model))
                .PopulateInto(SmartSearches);
        }
        #endregion
    }
}
