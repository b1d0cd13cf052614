/*
 * Turns a launcher user record into one display name of the form "First Last (user)".
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

namespace ixdeMex.Launcher.ViewModels
{
    public class ProjectUserSummaryViewModel : NotificationObject
    {
        public ProjectUserSummaryViewModel(LauncherUserDTO model)
        {
            // Trim only strips the outer spaces. An empty first name gives "Last (user)", but an
            // empty last name leaves "First  (user)" with a double space.
            this.Name = $"{model.FirstName} {model.LastName} ({model.UserName})".Trim();
        }

        public string Name { get; private set; }
    }
}
