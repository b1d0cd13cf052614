using System;
using System.ComponentModel;
using System.Windows;
using System.Globalization;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Converts between the date range and date time range types.
    /// </summary>
    public class DateRangeTypeConverter : TypeConverter
    {
        #region "Constructor(s)"

        public DateRangeTypeConverter() : base()
        {
        }

        #endregion

        #region "Converter Methods"

        /// <summary>
        /// Can the source object be converted to a DateRange object.
        /// </summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            // Only DateTimeRange is accepted as a source type, so any other type reports that it
            // cannot be converted.
            if (sourceType == typeof(DateTimeRange))
                return true;
            return false;
        }

        /// <summary>
        /// Can the DateRange object be converted to the destination type.
        /// </summary>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(DateTimeRange))
                return true;
            return false;
        }

        /// <summary>
        /// Converts the object into a date range.
        /// </summary>
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // Inside this branch the value is already known to be a non-null DateTimeRange, which
            // ToDateRange converts.
            if (value is DateTimeRange)
                return ((DateTimeRange)value).ToDateRange();

            // Any other value goes to the base converter, which throws for types it cannot handle.
            return base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        /// Converts the date range into an object of the destination type.
        /// </summary>
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // The value passed here is a DateRange, which ToDateTimeRange converts. A null value is
            // replaced by a default DateTimeRange instead.
            if (destinationType == typeof(DateTimeRange))
                return value == null ? new DateTimeRange() : ((DateRange)value).ToDateTimeRange();

            return base.ConvertTo(context, culture, value, destinationType);
        }

        #endregion
    }
}
