/*
 * Sets up and starts a WPF launcher. DesktopConfiguration carries the folder names, the legacy
 * settings database name and the default port. DesktopBootstrapper's constructor only hooks the
 * Application's Startup, DispatcherUnhandledException and Exit events. On Startup, Run names the
 * UI thread and creates the main window through a virtual method. It then fills a Unity container
 * with services and view models, lets a subclass adjust them, and binds view models to views by
 * convention. Last, it resolves the main window's view model, sets its title and version from the
 * entry assembly, and shows the window. On Exit the container is disposed.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Framework.WPF;
using ixdeMex.Framework.WPF.Reactive;
using ixdeMex.Framework.WPF.Views;
using ixdeMex.Launcher.Services;
using ixdeMex.Launcher.ViewModels;
using ixdeMex.Launcher.Views.WPF;
using System;
using System.IO;
using System.Reactive;
using System.Reflection;
using System.Windows;
using System.Windows.Threading;
using Unity;
using Unity.Injection;
using Unity.Lifetime;
using Window = ixdeMex.Framework.WPF.Controls.Window;

namespace ixdeMex.Launcher.Desktop
{
    /// <summary>
    /// Immutable values read by ConfigureContainer: the two folder names form the data folder,
    /// SettingsDatabaseName names the legacy settings file in it, and DefaultPort is passed to
    /// LauncherProxy.
    /// </summary>
    public sealed class DesktopConfiguration
    {
        public DesktopConfiguration(string companyFolder, string appFolder, string settingsDatabaseName, int defaultPort)
        {
            CompanyFolder = companyFolder;
            AppFolder = appFolder;
            SettingsDatabaseName = settingsDatabaseName;
            DefaultPort = defaultPort;
        }

        public string CompanyFolder { get; private set; }
        public string AppFolder { get; private set; }
        public string SettingsDatabaseName { get; private set; }
        public int DefaultPort { get; private set; }
    }

    public abstract class DesktopBootstrapper
    {
        private readonly DesktopConfiguration _Config;
        /// <summary>
        /// Owned by the bootstrapper for the application's lifetime and disposed only in Shutdown,
        /// on Application.Exit.
        /// </summary>
        private readonly UnityContainer _Container = new UnityContainer();

        private Window _MainWindow;

        /// <summary>
        /// Nothing is built here; the work starts when Startup fires, so the bootstrapper must be
        /// constructed before the application starts running or Run is never called.
        /// </summary>
        public DesktopBootstrapper(Application app, DesktopConfiguration config)
        {
            if (app == null) throw new ArgumentNullException(nameof(app));
            if (config == null) throw new ArgumentNullException(nameof(config));
            _Config = config;

            app.Startup += (s, e) => Run(app);
            app.DispatcherUnhandledException += (s, e) => OnError(e.Exception);
            app.Exit += (s, e) => Shutdown();
        }

        private void Run(Application app)
        {
            // Application setup
            if (string.IsNullOrEmpty(app.Dispatcher.Thread.Name)) app.Dispatcher.Thread.Name = "UI Thread";

            // Main window setup
            _MainWindow = CreateMainWindow();
            // The window is needed before ConfigureContainer, because WindowService is registered
            // with this exact instance.
            if (_MainWindow == null) throw new ArgumentNullException(nameof(_MainWindow));

            ConfigureContainer();
            // Runs after the defaults so a subclass can re-register a mapping to replace one, or
            // add its own.
            RegisterOverride(_Container);

            // Check for RDP session
            ixdeMex.Framework.Core.Media.Animation.IsDisabled = System.Windows.Forms.SystemInformation.TerminalServerSession;
            BindViewsInternal();

            Assembly entry = Assembly.GetEntryAssembly();
            // LauncherViewModel is registered without a lifetime manager, so this resolves a new
            // instance built with the services registered above.
            IMainWindowViewModel vm = _Container.Resolve<IMainWindowViewModel>();
            vm.Title = entry.GetName().Name;
            vm.Version = entry.GetName().Version.ToString();

            _MainWindow.DataContext = vm;

            Application.Current.MainWindow = _MainWindow;
            Application.Current.MainWindow.Show();
        }

        private void BindViewsInternal()
        {
            WPFViewBinder viewBinder = new WPFViewBinder();
            viewBinder.BindDefaultWPFViews();
            // Matches data types in the view model assembly that derive from NotificationObject
            // and end in "ViewModel" with UserControls in the window's assembly that end in
            // "View".
            viewBinder
                .AutoBind()
                .FromDataAssembly(typeof(LauncherViewModel).Assembly)
                .OfBaseDataType<NotificationObject>()
                .WithDataSuffix("ViewModel")
                .OfBaseViewType<System.Windows.Controls.UserControl>()
                .WithViewSuffix("View")
                .FromViewAssembly(typeof(LauncherWindow).Assembly)
                .Bind();

            // Called after the default and convention bindings, so subclass bindings are added on
            // top of them.
            BindViewsOverride(viewBinder);
        }

        protected virtual void BindViewsOverride(IViewBinder binder)
        {
            // View binder setup
        }

        private void OnError(Exception ex)
        {
        }

        private void Shutdown()
        {
            // Disposing the container also releases the instances it holds under
            // container-controlled lifetimes.
            _Container.Dispose();
        }

        protected virtual Window CreateMainWindow()
        {
            // Overrides must not return null; Run throws if they do.
            return new LauncherWindow();
        }

        private void ConfigureContainer()
        {
            // Gives LocalApplicationData\CompanyFolder\AppFolder. All three databases and the
            // VersionService folder argument use this one directory.
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                         _Config.CompanyFolder,
                                         _Config.AppFolder);

            // Define our database paths
            string cachePath = Path.Combine(folder, "FileCache.db");
            string settingsPath = Path.Combine(folder, "Launcher.db");
            string legacySettingsPath = Path.Combine(folder, _Config.SettingsDatabaseName);

            // Registered as instances, so every resolve of these factories returns the same
            // object.
            _Container.RegisterInstance<ILegacySettingsSessionFactory>(new SQLiteLegacySettingsSessionFactory(legacySettingsPath));
            _Container.RegisterInstance<ISettingsSessionFactory>(new SQLiteSettingsSessionFactory(settingsPath));
            _Container.RegisterInstance<IFileCacheSessionFactory>(new SQLiteFileCacheSessionFactory(cachePath));
            // ContainerControlledLifetimeManager keeps one instance per container. Registrations
            // without it, such as SessionService or LiveProjectProxy, build a new object on each
            // resolve.
            _Container.RegisterType<IServerService, ServerService>(new ContainerControlledLifetimeManager());
            _Container.RegisterType<IFileCacheService, FileCacheService>(new ContainerControlledLifetimeManager());
            // Selects the constructor taking (ILegacySettingsSessionFactory, string). The factory
            // is resolved from the container, and the folder path is passed as a fixed value.
            _Container.RegisterType<IVersionService, VersionService>(new ContainerControlledLifetimeManager(), new InjectionConstructor(typeof(ILegacySettingsSessionFactory), folder));
            _Container.RegisterType<ISessionService, SessionService>();
            _Container.RegisterType<IProjectsService, ProjectsService>(new ContainerControlledLifetimeManager());
            _Container.RegisterType<IDashboardService, DashboardService>(new ContainerControlledLifetimeManager());
            _Container.RegisterType<IClientSessionService, ClientSessionService>(new ContainerControlledLifetimeManager());
            _Container.RegisterType<IConnectableLiveProjectProxy, LiveProjectProxy>();
            _Container.RegisterType<ILiveProjectProxyManager, LiveProjectProxyManager>(new ContainerControlledLifetimeManager());
            _Container.RegisterType<ILiveProjectService, LiveProjectService>();
            _Container.RegisterType<ILiveServerService, LiveServerService>();
            _Container.RegisterType<ILauncherService, LauncherService>();
            _Container.RegisterType<ILiveProjectService, LiveProjectService>();

            // The page factory gets a delegate that resolves any type from this container, so
            // pages it creates receive their registered dependencies.
            _Container.RegisterType<IPageFactory, PageFactory>(new InjectionConstructor(new Func<Type, object>(x => _Container.Resolve(x))));

            _Container.RegisterType<INavigationRouter, NavigationRouter>(new ContainerControlledLifetimeManager());
            // Must follow the NavigationRouter registration, because Decorate throws when no
            // registration exists. Afterwards INavigationRouter resolves to a single
            // LoadableNavigationRouter that is given the NavigationRouter singleton as its inner
            // router.
            _Container.Decorate<INavigationRouter, LoadableNavigationRouter>(new ContainerControlledLifetimeManager());
            // Each resolve creates a new proxy carrying the configured default port.
            _Container.RegisterType<ILauncherProxy, LauncherProxy>(new InjectionConstructor(_Config.DefaultPort));
            _Container.RegisterType<ISchedulerProvider, DispatcherSchedulerProvider>(new ContainerControlledLifetimeManager());

            _Container.RegisterType<IWindowService, WindowService>(new ContainerControlledLifetimeManager(), new InjectionConstructor(_MainWindow));

            // Setup ViewModels
            _Container.RegisterType<IMainWindowViewModel, LauncherViewModel>();

            // Distinct names let the three section mappings coexist; registering again under one
            // of these names would replace that mapping.
            _Container.RegisterType<ILauncherSection, ProjectsPageViewModel>("Projects");
            _Container.RegisterType<ILauncherSection, DashboardPageViewModel>("Dashboard");
            _Container.RegisterType<ILauncherSection, SettingsPageViewModel>("Settings");
        }

        /// <summary>
        /// Empty by default; runs after ConfigureContainer, so registrations made here take the
        /// place of defaults for the same type and name.
        /// </summary>
        protected virtual void RegisterOverride(IUnityContainer container)
        {
        }
    }
}
