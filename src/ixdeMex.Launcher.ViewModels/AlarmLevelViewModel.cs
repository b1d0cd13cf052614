/*
 * Defines a notification object that has only an empty parameterless constructor and no members of
 * its own.
 */
namespace ixdeMex.Launcher.ViewModels
{
    using ixdeMex.Framework.Core.MVVM;

    public class AlarmLevelViewModel : NotificationObject
    {
        #region Constructors

        public AlarmLevelViewModel()
        {
        }

        #endregion
    }
}
