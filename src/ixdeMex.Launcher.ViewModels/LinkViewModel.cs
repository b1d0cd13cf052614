/*
 * Holds a named link whose LaunchCommand passes the link's Url to Process.Start.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Launcher.Services;

namespace ixdeMex.Launcher.ViewModels
{
    public class LinkViewModel : NotificationObject
    {
        public LinkViewModel(string name, string url)
        {
            this.Name = name;
            this.Url = url;

            this.LaunchCommand = ObservableCommand.Create(this.Launch);
        }

        public IObservableCommand LaunchCommand { get; private set; }

        public string Name { get; private set; }

        public string Url { get; private set; }

        /// <summary>
        /// Does nothing when Url is null or empty, which is the case for a link parsed without a
        /// Url attribute.
        /// </summary>
        private void Launch()
        {
            if (string.IsNullOrEmpty(this.Url))
            {
                return;
            }

            System.Diagnostics.Process.Start(this.Url);
        }
    }
}
