/*
 * Turns a timestamp and an offset in seconds into elapsed-time text.
 */
using System;

namespace ixdeMex.Launcher.ViewModels
{
    public sealed class Formatters
    {
        public static string Age(DateTime updated, long seconds)
        {
            var act = updated.AddSeconds(-seconds);

            var age = DateTime.Now - act;

            // For example, an elapsed time of 1 day 2:03:04 prints as "1d 02:03:04", under a day
            // as "02:03:04", and over 365 days as "--".
            if(age.Days > 365)
            {
                return "--";
            }
            else if(age.Days > 0)
            {
                return age.ToString(@"d\d\ hh\:mm\:ss");
            }

            return age.ToString(@"hh\:mm\:ss");
        }
    }
}
