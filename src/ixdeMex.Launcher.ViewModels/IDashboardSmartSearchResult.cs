/*
 * Read-only name, color and count of a dashboard search result, with change notification.
 */
using System.ComponentModel;

namespace ixdeMex.Launcher.ViewModels
{
    public interface IDashboardSmartSearchResult : INotifyPropertyChanged
    {
        string Name { get; }
        string Color { get; }
        int Count { get; }
    }
}
