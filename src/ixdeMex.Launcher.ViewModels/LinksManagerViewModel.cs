/*
 * Reads link entries from a Links.xml file and keeps two lists: the full set and a filtered set
 * for display. LoadLinksCommand parses the file on a background task and fills both lists. Each
 * change to LinksSearch is sampled, moved to the main-thread scheduler and used to rebuild Links
 * from AllLinks through LinkFilter. ShowLinksSearch follows the non-empty state of AllLinks, and
 * every subscription is disposed with the view model.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reactive;
using System.Reactive.Concurrency;
using System.Reactive.Linq;
using System.Threading.Tasks;
using System.Xml;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;
using DynamicData.Binding;

namespace ixdeMex.Launcher.ViewModels
{
    public class LinksManagerViewModel : DisposableViewModel
    {
        private string _LinksSearch;
        private bool _ShowLinksSearch;

        /// <summary>
        /// This is a relative path, so it is resolved against the process's current working
        /// directory.
        /// </summary>
        private readonly string _FilePath = "Links.xml";

        public ObservableCollectionExtended<LinkViewModel> AllLinks { get; private set; } = new ObservableCollectionExtended<LinkViewModel>();

        public ObservableCollectionExtended<LinkViewModel> Links { get; private set; } = new ObservableCollectionExtended<LinkViewModel>();

        public LinksManagerViewModel(ISchedulerProvider schedulerProvider)
        {
            if (schedulerProvider == null) throw new ArgumentNullException(nameof(schedulerProvider));

            this.LoadLinksCommand = this.CreateCommand(LoadLinksAsync)
                .DisposeWith(this);

            this.AllLinks.WhenCollectionNotEmpty()
                .Subscribe(x => this.ShowLinksSearch = x)
                .DisposeWith(this);

            // Sample passes on at most the latest search text every 100 ms, so fast typing
            // refilters a few times rather than once per keystroke. The filtered set is then
            // loaded into Links on the main-thread scheduler.
            this.WhenPropertyValueChanged(x => x.LinksSearch)
                .Sample(TimeSpan.FromMilliseconds(100))
                .ObserveOn(schedulerProvider.MainThread)
                .Select(x => this.AllLinks.Where(y => this.LinkFilter(y)))
                .Subscribe(x => this.Links.BatchLoad(x))
                .DisposeWith(this);
        }

        #region [ Commands   ]

        public IObservableCommand LoadLinksCommand { get; private set; }

        #endregion

        #region [ Properties ]

        public string LinksSearch
        {
            get { return this._LinksSearch; }
            set { this.SetValue(ref this._LinksSearch, value); }
        }

        public bool ShowLinksSearch
        {
            get { return this._ShowLinksSearch; }
            set { this.SetValue(ref this._ShowLinksSearch, value); }
        }

        #endregion

        #region [ Methods  : Private  ]

        private async Task LoadLinksAsync()
        {
            // If the file is missing, both lists stay as they were and no error is raised.
            if (!File.Exists(this._FilePath)) return;

            var results = await Task.Run(() => this.ParseLinks(this._FilePath));

            this.AllLinks.BatchLoad(results);
            // Links gets the full, unfiltered result and keeps it until LinksSearch next changes.
            this.Links.BatchLoad(results);
        }

        private List<LinkViewModel> ParseLinks(string xmlPath)
        {
            var results = new List<LinkViewModel>();

            var doc = new XmlDocument();
            // With no resolver, external DTDs and entities that the file refers to are not
            // fetched.
            doc.XmlResolver = null;
            doc.Load(xmlPath);
            var node = doc.DocumentElement.SelectSingleNode("/Links");

            // Every element child of the root element becomes a link; a missing Name or Url attribute
            // yields null for that value.
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
            {
                // Skips the text, whitespace and comment nodes that sit between elements.
                if (n.NodeType != XmlNodeType.Element) continue;
                var name = n.Attributes["Name"]?.InnerText;
                var url = n.Attributes["Url"]?.InnerText;
                var vm = new LinkViewModel(name, url);
                results.Add(vm);
            }

            return results;
        }

        /// <summary>
        /// Every link passes while the search is empty. Otherwise a link needs a case-insensitive
        /// substring match on Name: a search for "geo" keeps "GeoServer" and drops any link that
        /// has no Name.
        /// </summary>
        private bool LinkFilter(LinkViewModel link)
        {
            if (string.IsNullOrEmpty(this.LinksSearch)) return true;

            if (string.IsNullOrEmpty(link.Name)) return false;

            if (!(link.Name.IndexOf(this.LinksSearch, StringComparison.OrdinalIgnoreCase) > -1))
            {
                return false;
            }
            return true;
        }

        #endregion
    }
}
