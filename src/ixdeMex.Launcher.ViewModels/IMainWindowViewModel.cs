/*
 * Settable title and version text exposed by a main window view model.
 */
namespace ixdeMex.Launcher.ViewModels
{
    public interface IMainWindowViewModel
    {
        string Title { get; set; }
        string Version { get; set; }
    }
}
