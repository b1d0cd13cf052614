namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// A smart search of a project, as listed for the dashboard.
    /// </summary>
    public class LauncherSmartSearchSummaryDTO
    {
        public long ID { get; set; }
        public string Name { get; set; }
    }
}
