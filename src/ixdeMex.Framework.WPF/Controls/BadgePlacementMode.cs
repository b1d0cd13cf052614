namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Where a badge sits on the element it decorates.
    /// </summary>
    public enum BadgePlacementMode
    {
        TopRight
    }
}
