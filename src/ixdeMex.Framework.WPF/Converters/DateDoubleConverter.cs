using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.Core.Data;
using Microsoft.VisualBasic.CompilerServices;
using DateRange = ixdeMex.Framework.Core.Data.DateRange;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter That converts a <see cref="System.DateTime"/> into a double value
	/// and vice versa.
	/// </summary>
	public class DateDoubleConverter : MarkupExtensionConverter<DateDoubleConverter>
	{
		#region Contructors

        /// <summary>
		/// Standard constructor.
		/// </summary>
		public DateDoubleConverter()
        {
        }
        #endregion Constructors
        #region IValueConverter Implementation

        /// <summary>
        /// Converts a <see cref="System.DateTime"/> value into a double value.
        /// </summary>
        /// <param name="value">Object of type <see cref="System.DateTime"/></param>
        /// <param name="targetType">Double</param>
        /// <param name="parameter">Ignored by this implementation.</param>
        /// <param name="culture">Ignored by this implementation.</param>
        /// <returns></returns>
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is System.DateTime)
            {
                var dateTime = (System.DateTime)value;
                // The date is returned as its tick count, 100 ns units since 0001-01-01.
                return (double)dateTime.Ticks;
            }
            if (value is DateRange)
            {
                // A DateRange is first turned into a DateTimeRange so that it falls into the next
                // branch.
                value = ((DateRange)value).ToDateTimeRange();
            }
            if (value is DateTimeRange)
            {
                var dateRange = (DateTimeRange)value;
                return new DataRange(dateRange.StartDateTime.Ticks, dateRange.EndDateTime.Ticks);
            }
            if (value is IEnumerable<System.DateTime>)
            {
                var uiDates = (IEnumerable<System.DateTime>)value;
                return new DoubleCollection(uiDates.Select(x => (double)x.Ticks));
            }
            // Otherwise return the source value without converting it...
            return value;
        }

        /// <summary>
        /// Converts a double value into a <see cref="System.DateTime"/> value.
        /// </summary>
        /// <param name="value">Double</param>
        /// <param name="targetType">The type of the target object to convert to. Ignored by this implementation.</param>
        /// <param name="parameter">An optional parameter to be used in the converter logic. Ignored by this implementation.</param>
        /// <param name="culture">The culture of the application. Ignored by this implementation.</param>
        /// <returns>An instance of <see cref="System.DateTime"/></returns>
        public override object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is double)
            {
                // Unlike the DateTimeConverters version, NaN and infinities are not filtered here,
                // and the fraction is dropped rather than rounded.
                return new DateTime(Conversions.ToLong(value));
            }
            if (value is IEnumerable<double>)
            {
                var uiRanges = (IEnumerable<double>)value;
                // Elements are rounded, and checked arithmetic throws on values beyond the long
                // range.
                return uiRanges.Select(x => new System.DateTime(checked((long)Math.Round(x)))).ToList();
            }
            if (value is DataRange)
            {
                var dataRange = (DataRange)value;
                return checked(new DateTimeRange(new System.DateTime((long)Math.Round(dataRange.Min)), new System.DateTime((long)Math.Round(dataRange.Max))));
            }
            // Otherwise return the source value without converting it...
            return value;
		}

		#endregion
	}
}
