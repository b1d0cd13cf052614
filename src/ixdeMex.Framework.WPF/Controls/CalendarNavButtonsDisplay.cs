namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Which navigation buttons a calendar shows.
    /// </summary>
    public enum CalendarNavButtonsDisplay
    {
        None,
        Back,
        Forward,
        BackForward
    }
}
