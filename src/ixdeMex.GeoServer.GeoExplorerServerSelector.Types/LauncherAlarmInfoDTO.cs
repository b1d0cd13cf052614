namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// An active alarm event of a project; the launcher groups and sorts them by Level.
    /// </summary>
    public class LauncherAlarmInfoDTO
    {
        public string Info { get; set; }
        public int Level { get; set; }
        public string LevelName { get; set; }
        public string Color { get; set; }
    }
}
