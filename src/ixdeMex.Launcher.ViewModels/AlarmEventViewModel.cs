/*
 * Wraps a required alarm info object and exposes its info text, level, level name and color as
 * read-only properties that read from that object on each access.
 */
namespace ixdeMex.Launcher.ViewModels
{
    using ixdeMex.Framework.Core.MVVM;
    using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

    public class AlarmEventViewModel : NotificationObject
    {
        #region Fields

        private readonly LauncherAlarmInfoDTO _Model;

        #endregion

        #region Constructors

        public AlarmEventViewModel(LauncherAlarmInfoDTO model)
        {
            // Rejecting null here lets every property below use the model without further checks.
            if (model == null)
            {
                throw new System.ArgumentNullException(nameof(model));
            }

            this._Model = model;
        }

        #endregion

        #region Properties

        public string Info => this._Model.Info;

        public int Level => this._Model.Level;

        public string LevelName => this._Model.LevelName;

        public string Color => this._Model.Color;

        #endregion
    }
}
