/*
 * Subclasses the desktop bootstrapper to give its base a fixed configuration, and returns the main
 * window from the base unchanged.
 */
using ixdeMex.Framework.WPF.Controls;
using ixdeMex.Launcher.Desktop;
using System.Windows;
using System.Windows.Controls;
using Unity;
using Window = ixdeMex.Framework.WPF.Controls.Window;

namespace GeoExplorerLauncher
{
    public class Bootstrapper : DesktopBootstrapper
    {
        public Bootstrapper(Application app) : base(app, new DesktopConfiguration("ixdeMex", "GeoExplorer", "GeoExplorer.db", 13020))
        {
        }

        protected override Window CreateMainWindow()
        {
            Window w = base.CreateMainWindow();
            return w;
        }

        /// <summary>
        /// The empty body means this class registers no extra types in the Unity container.
        /// </summary>
        protected override void RegisterOverride(IUnityContainer container)
        {
        }
    }
}
