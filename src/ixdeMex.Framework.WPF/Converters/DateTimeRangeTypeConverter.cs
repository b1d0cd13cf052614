/*
 * Converts DateRange and DataRange values into a DateTimeRange and back. A DateRange maps through
 * its start and end dates. A DataRange is treated as a pair of DateTime tick counts, so its Min
 * and Max become DateTime values, and a DateTimeRange maps back to ticks. An invalid DataRange
 * becomes DateTimeRange.Empty, and an empty DateTimeRange becomes DataRange.Invalid.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Converters
{
    public class DateTimeRangeTypeConverter : TypeConverter
    {
        public DateTimeRangeTypeConverter() : base()
        {
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            // The check compares exact types, so a string or any other source type is refused.
            if (sourceType == typeof(DateRange) || sourceType == typeof(DataRange))
                return true;
            return false;
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(DateRange) || destinationType == typeof(DataRange))
                return true;
            return false;
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is DateRange)
            {
                DateRange dateRange = (DateRange)value;
                return new DateTimeRange(dateRange.StartDate, dateRange.EndDate);
            }
            else if (value is DataRange)
            {
                DataRange dataRange = (DataRange)value;
                if (!dataRange.IsValid())
                    return DateTimeRange.Empty;
                // The DataRange bounds are rounded to whole ticks, so a Min
                // of 12.6 becomes 13. The checked context makes an out-of-range bound throw
                // instead of wrapping.
                return checked(new DateTimeRange(new System.DateTime((long)Math.Round(dataRange.Min)), new System.DateTime((long)Math.Round(dataRange.Max))));
            }

            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // The cast runs before the destination check, so a value of another type throws
            // InvalidCastException here.
            DateTimeRange dateTimeRange = (DateTimeRange)value;

            if (destinationType == typeof(DateRange))
                return new DateRange(dateTimeRange.StartDateTime, dateTimeRange.EndDateTime);
            else if (destinationType == typeof(DataRange))
            {
                if (dateTimeRange.IsEmpty)
                    return DataRange.Invalid;
                // Ticks are 100-nanosecond units, so one day spans 864,000,000,000 in the
                // resulting DataRange.
                return new DataRange(dateTimeRange.StartDateTime.Ticks, dateTimeRange.EndDateTime.Ticks);
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
