/*
 * Summarises one group of alarm rows for display. Name and Color come from the group's first row,
 * and Count is the number of rows in the group.
 */
using System;
using System.Linq;
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

namespace ixdeMex.Launcher.ViewModels
{
    public class ProjectAlarmEventSummaryViewModel : NotificationObject
    {
        public ProjectAlarmEventSummaryViewModel(IGrouping<int, LauncherAlarmInfoDTO> grouping)
        {
            // First throws if the group is empty.
            var row = grouping.First();

            this.Name = row.LevelName;
            this.Color = row.Color;
            this.Count = grouping.Count();
        }

        public string Name { get; private set; }

        public string Color { get; private set; }

        public int Count { get; private set; }
    }
}
