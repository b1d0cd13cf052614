/*
 * Pairs display text with a TimeSpan, and its equality and hash code use only the time, so two
 * items with different text but the same span count as equal.
 */
using System;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TimeItem
    {
        private string _Display;
        public string Display
        {
            get { return _Display; }
            set { _Display = value; }
        }
        private TimeSpan _Time;
        public TimeSpan Time
        {
            get { return _Time; }
            set { _Time = value; }
        }

        public TimeItem(string display, TimeSpan time)
        {
            Display = display;
            Time = time;
        }

        /// <summary>
        /// Returns false for null or any object that is not a TimeItem.
        /// </summary>
        public override bool Equals(object obj)
        {
            var tmp = obj as TimeItem;
            if (tmp != null)
                return this.Time == tmp.Time;

            return false;
        }

        public override int GetHashCode()
        {
            return Time.GetHashCode();
        }
    }
}
