namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Where a coach mark is placed relative to its element.
    /// </summary>
    public enum CoachPosition
    {
        TopCenter
    }
}
