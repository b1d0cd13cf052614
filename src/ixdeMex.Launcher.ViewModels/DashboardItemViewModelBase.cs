/*
 * Provides the base for dashboard entries: an ID, a name, an order, an editing flag and a
 * DeleteCommand. The values are stored through SetValue. DeleteCommand is created here with no
 * action attached; DashboardItemParentViewModelBase watches for it to complete and carries out the
 * deletion through the dashboard service.
 */
namespace ixdeMex.Launcher.ViewModels
{
    using ixdeMex.Framework.Core.MVVM;
    using System.Reactive;

    public abstract class DashboardItemViewModelBase : NavigationViewModel
    {
        #region Fields

        private long _ID;
        private string _Name;
        private int _Order;
        private bool _IsEditing;

        #endregion

        #region Constructors

        public DashboardItemViewModelBase()
        {
            // The command is disposed together with this object.
            this.DeleteCommand = ObservableCommand.Create().DisposeWith(this);
        }

        #endregion

        #region Properties

        public IObservableCommand DeleteCommand { get; private set; }

        /// <summary>
        /// Only derived classes can assign ID. Outside code can change Name, Order and IsEditing
        /// but not an item's identity.
        /// </summary>
        public long ID
        {
            get => this._ID;
            protected set => this.SetValue(ref this._ID, value);
        }

        public string Name
        {
            get => this._Name;
            set => this.SetValue(ref this._Name, value);
        }

        /// <summary>
        /// Gets or sets the order so that DashboardTiles can be organized without a pk column
        /// </summary>
        /// <value>
        /// The order.
        /// </value>
        public int Order
        {
            // Parent levels sort their child lists by this value from highest to lowest.
            get => this._Order;
            set => this.SetValue(ref this._Order, value);
        }

        public bool IsEditing
        {
            get => this._IsEditing;
            set => this.SetValue(ref this._IsEditing, value);
        }

        #endregion
    }
}
