/*
 * Holds the ID and name of one smart search summary for display, taken from a
 * LauncherSmartSearchSummaryDTO or given directly.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

namespace ixdeMex.Launcher.ViewModels
{
    public class DashboardSmartSearchRemoteViewModel : NotificationObject
    {
        /// <summary>
        /// Delegates to the (id, name) constructor, so both paths set the same properties.
        /// </summary>
        public DashboardSmartSearchRemoteViewModel(LauncherSmartSearchSummaryDTO model)
            : this(model.ID, model.Name)
        { }

        public DashboardSmartSearchRemoteViewModel(long id, string name)
        {
            ID = id;
            Name = name;
        }

        public long ID { get; private set; }

        public string Name { get; private set; }
    }
}
