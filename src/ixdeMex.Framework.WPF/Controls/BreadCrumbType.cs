namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// The kind of a breadcrumb item: the first item or one of the segments after it.
    /// </summary>
    public enum BreadCrumbType
    {
        Root,
        Segment
    }
}
