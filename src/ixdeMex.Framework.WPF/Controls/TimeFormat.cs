namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// How a date/time picker shows the time: short, long, as epoch time, or with a custom format string.
    /// </summary>
    public enum TimeFormat
    {
        ShortTime,
        LongTime,
        EpochTime,
        Custom
    }
}
