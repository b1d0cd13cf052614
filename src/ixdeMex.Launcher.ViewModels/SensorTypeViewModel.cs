/*
 * Holds the counts for one sensor type. Its auto-properties raise no change notifications, so the
 * counts are meant to be set before binding.
 */
using ixdeMex.Framework.Core.MVVM;

namespace ixdeMex.Launcher.ViewModels
{
    public class SensorTypeViewModel : NotificationObject
    {
        public string SensorTypeName { get; set; }
        public int LatentCount { get; set; }
        public int AlarmCount { get; set; }
        public int WarningCount { get; set; }
        public int TotalCount { get; set; }
   }
}
