/*
 * Read-only view of a launcher user's name fields. It rejects a null model, and each property
 * reads straight from that model, so no change notifications are raised for them.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using System;

namespace ixdeMex.Launcher.ViewModels
{
    public class UserViewModel : NotificationObject
    {
        private LauncherUserDTO _Model;

        public UserViewModel(LauncherUserDTO model)
        {
            _Model = model ?? throw new ArgumentNullException(nameof(model));
        }

        public string FirstName => _Model.FirstName;
        public string LastName => _Model.LastName;
        public string UserName => _Model.UserName;
    }
}
