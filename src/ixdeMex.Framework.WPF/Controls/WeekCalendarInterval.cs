namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// One grid line of a week calendar: its position (Value) and whether it is a major (hour or
    /// day) line or a minor one.
    /// </summary>
    public class WeekCalendarInterval
    {
        public WeekCalendarInterval(bool isMajor, double value)
        {
            IsMajor = isMajor;
            Value = value;
        }

        public bool IsMajor { get; }

        public double Value { get; }
    }
}
