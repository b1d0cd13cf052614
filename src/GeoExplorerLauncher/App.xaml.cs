/*
 * Constructs a Bootstrapper with this application instance as soon as the WPF application object
 * is created.
 */
using ixdeMex.Launcher.Desktop;
using System.Windows;
using Unity;

namespace GeoExplorerLauncher
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private readonly Bootstrapper _Bootstrapper;

        public App() : base()
        {
            _Bootstrapper = new Bootstrapper(this);
        }
    }
}
