namespace ixdeMex.GeoServer.GeoExplorerServerSelector.Types
{
    /// <summary>
    /// One block of a file; BlockIndex is 1-based and matches the block number asked for.
    /// </summary>
    public class ixdeMexFileBlock
    {
        public int BlockIndex { get; set; }
        public byte[] BlockData { get; set; }
    }
}
