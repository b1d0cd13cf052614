/*
 * Main window view model. It owns the section list and a single dialog slot, and it routes
 * navigation requests either to a newly created dialog page or to a section switch before passing
 * them to the router. A dialog closes either through CloseDialogCommand or through its own
 * WhenCloseRequested stream; both clear Dialog and then call OnNavigatedFrom on the page. The
 * first section is made active during construction.
 */
using System;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;

namespace ixdeMex.Launcher.ViewModels
{
    /// <summary>
    /// Class RootViewModel.
    /// </summary>
    /// <seealso cref="WindowViewModel" />
    public class RootViewModel : WindowViewModel, IMainWindowViewModel
    {
        private readonly IPageFactory _PageFactory;
        private readonly INavigationRouter _Router;
        private readonly ILauncherService _LauncherService;
        private readonly Func<ILiveProjectService> _ProjectServiceFactory;
        private readonly System.Reactive.ISchedulerProvider _SchedulerProvider;

        private string _Version;
        private IPage _Dialog;

        /// <summary>
        /// Initializes a new instance of the <see cref="RootViewModel"/> class.
        /// </summary>
        /// <param name="pageFactory">The page factory.</param>
        /// <param name="router">The router.</param>
        /// <param name="launcherService">The launcher service.</param>
        /// <param name="projectServiceFactory">The project service factory.</param>
        /// <param name="schedulerProvider">The scheduler provider.</param>
        /// <param name="sections">The sections.</param>
        /// <exception cref="System.ArgumentNullException">
        /// sections
        /// or
        /// pageFactory
        /// or
        /// router
        /// or
        /// launcherService
        /// or
        /// projectServiceFactory
        /// or
        /// schedulerProvider
        /// </exception>
        public RootViewModel(IPageFactory pageFactory, INavigationRouter router, ILauncherService launcherService, Func<ILiveProjectService> projectServiceFactory, System.Reactive.ISchedulerProvider schedulerProvider, ILauncherSection[] sections)
        {
            // Sections is checked before the other arguments, so a null sections array throws
            // first.
            if (sections == null)
            {
                throw new ArgumentNullException(nameof(sections));
            }

            this._PageFactory = pageFactory ?? throw new ArgumentNullException(nameof(pageFactory));
            this._Router = router ?? throw new ArgumentNullException(nameof(router));
            this._LauncherService = launcherService ?? throw new ArgumentNullException(nameof(launcherService));
            this._ProjectServiceFactory = projectServiceFactory ?? throw new ArgumentNullException(nameof(projectServiceFactory));
            this._SchedulerProvider = schedulerProvider ?? throw new ArgumentNullException(nameof(schedulerProvider));

            // Sections must not be empty, because the constructor ends by calling First() on
            // SectionManager.Sections, which throws on an empty sequence.
            this.SectionManager = new SectionManagerViewModel<ILauncherSection>(this, sections).DisposeWith(this);

            // Enabled only while a dialog is open, and it closes the dialog that is currently
            // shown.
            this.CloseDialogCommand = this.CreateCommand(() => this.CloseDialog(this.Dialog), this.WhenPropertyIsNotNull(x => x.Dialog)).DisposeWith(this);
            // Opens ServerSettingsPageViewModel as a dialog with a default (null) parameter.
            this.AddProjectCommand = this.CreateCommand(() => this.Navigate(NavigationType.Dialog, default(ServerSettingsPageViewModel)))
                .DisposeWith(this);

            // Switch follows only the current dialog's close requests. Replacing or clearing
            // Dialog drops the previous page's stream, so a stale page cannot close a newer one.
            this.WhenPropertyValueChanged(x => x.Dialog)
                .Select(x => x == null ? Observable.Empty<IPage>() : x.WhenCloseRequested)
                .Switch()
                .Subscribe(x => this.CloseDialog(x))
                .DisposeWith(this);

            this.WhenNavigateRequested.Subscribe(this.HandleNavigationRequest).DisposeWith(this);

            // Default to the first section
            this.SectionManager.Sections.First().IsActive = true;

        }

        public IObservableCommand CloseDialogCommand { get; private set; }
        public IObservableCommand AddProjectCommand { get; private set; }

        public SectionManagerViewModel<ILauncherSection> SectionManager { get; private set; }

        public new string Title
        {
            get => base.Title;
            set => base.Title = value;
        }
        
        public string Version
        {
            get { return this._Version; }
            set { this.SetValue(ref _Version, value); }
        }

        public IPage Dialog
        {
            get => this._Dialog;
            set => this.SetValue(ref _Dialog, value);
        }

        /// <summary>
        /// Dialog is cleared first. The Switch above then unsubscribes from this page's close
        /// requests before OnNavigatedFrom runs on it.
        /// </summary>
        private void CloseDialog(IPage dlg)
        {
            this.Dialog = null;
            dlg.OnNavigatedFrom();
        }

        /// <summary>
        /// As async void, this cannot be awaited by the subscriber. An exception from page creation
        /// or routing is raised on the synchronization context rather than returned.
        /// </summary>
        public async void HandleNavigationRequest(NavigationRequest request)
        {
            // Contexts are tested with separate ifs. A request whose Context is neither Dialog nor
            // Section is ignored.
            if (request.Context == NavigationType.Dialog)
            {
                // The page is created and placed in Dialog, and TargetInstance is set before
                // routing, so the router receives the created page.
                var p = this._PageFactory.Create(request.Target);
                this.Dialog = p;
                request.TargetInstance = p;
                await this._Router.RouteAsync(request);
            }

            if (request.Context == NavigationType.Section)
            {
                // Matches by exact runtime type, so a subclass of the target does not match.
                // Single throws if no section, or more than one, has that type.
                var page = this.SectionManager.Sections
                    .Where(x => x.GetType() == request.Target).Single();


                // Marks the chosen section active and every other section inactive.
                this.SectionManager.Sections
                    .ForEach(x => x.IsActive = x == page);

                this.SectionManager.SelectedSection = page;
                request.TargetInstance = page;

                await this._Router.RouteAsync(request);
            }
        }
    }
}
