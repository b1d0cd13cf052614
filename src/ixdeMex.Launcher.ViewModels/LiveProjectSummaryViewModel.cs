/*
 * Wraps a project summary returned by the live server in a notifying view model that exposes ID
 * and Name. Both values are copied from the DTO once, at construction.
 */
using ixdeMex.Framework.Core.Data;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using System;

namespace ixdeMex.Launcher.ViewModels
{
    public class LiveProjectSummaryViewModel : NotificationObject, INameID
    {
        private long _ID;
        private string _Name;

        public LiveProjectSummaryViewModel(LauncherProjectSummaryDTO model)
        {
            // A null DTO is rejected before any of its properties is read.
            if (model == null) throw new ArgumentNullException(nameof(model));

            this.ID = model.ID;
            this.Name = model.Name;
        }

        #region [ Properties : Public  ]

        public long ID
        {
            get { return this._ID; }
            set { this.SetValue(ref this._ID, value); }
        }

        public string Name
        {
            get { return this._Name; }
            set { this.SetValue(ref this._Name, value); }
        }

        #endregion
    }
}
