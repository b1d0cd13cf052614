namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// One file of the client version: FileName is relative to the version folder, BlockCount
    /// counts the blocks of the size asked for, and an empty Hash keeps the file out of the cache.
    /// </summary>
    public class ixdeMexFileInfo
    {
        public string FileName { get; set; }
        public int BlockCount { get; set; }
        public string Hash { get; set; }
    }
}
