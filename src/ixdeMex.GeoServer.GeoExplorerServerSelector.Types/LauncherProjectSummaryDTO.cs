namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// A project a server offers, as listed by GetProjects.
    /// </summary>
    public class LauncherProjectSummaryDTO
    {
        public long ID { get; set; }
        public string Name { get; set; }
    }
}
