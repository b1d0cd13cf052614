/*
 * Maps a Controls.TimeFormat value to the Core.Data.DateTimeFormat member with the same name for
 * one-way bindings; any value outside the four named cases maps to ShortTime.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{

public class TimeFormatToDateTimeFormatConverter : IValueConverter
{

    public object Convert(
        object value,
        Type targetType,
        object parameter,
        CultureInfo culture )
    {
        // The unboxing cast throws on null, or on a value that is neither this enum nor its
        // underlying type.
        var timeFormat = (Controls.TimeFormat) value;

        switch( timeFormat )
        {
            case Controls.TimeFormat.Custom:
                return Core.Data.DateTimeFormat.Custom;
            case Controls.TimeFormat.ShortTime:
                return Core.Data.DateTimeFormat.ShortTime;
            case Controls.TimeFormat.LongTime:
                return Core.Data.DateTimeFormat.LongTime;
            case Controls.TimeFormat.EpochTime:
                return Core.Data.DateTimeFormat.EpochTime;
            default:
                return Core.Data.DateTimeFormat.ShortTime;
        }
    }


    public object ConvertBack(
        object value,
        Type targetType,
        object parameter,
        CultureInfo culture )
    {
        throw new NotImplementedException();
    }

}

}
