using ixdeMex.Framework.Core.MVVM;

namespace ixdeMex.Launcher.ViewModels
{
    /// <summary>
    /// A page shown as one of the main window's sections; only the active one is shown.
    /// </summary>
    public interface ILauncherSection : IPage
    {
    }
}
