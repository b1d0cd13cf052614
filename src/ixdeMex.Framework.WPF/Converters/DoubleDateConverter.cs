using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.Core.Data;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using DateRange = ixdeMex.Framework.Core.Data.DateRange;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Markup extension to convert <see cref="System.DateTime"/> into double values
	/// and vice versa.
	/// </summary>
	public class DoubleDateConverter : MarkupExtensionConverter<DoubleDateConverter>
	{
		#region Constructors

        /// <summary>
		/// Standard constructor.
		/// </summary>
		public DoubleDateConverter()
        {
        }

        #endregion

        #region IValueConverter Implementation

        /// <summary>
        /// Modifies the source data before passing it to the target for display in the UI.
        /// </summary>
        /// <param name="value">The source data being passed to the target.</param>
        /// <param name="targetType">The <see cref="Type"/> of data expected by the target dependency property.</param>
        /// <param name="parameter">	An optional parameter to be used in the converter logic.</param>
        /// <param name="culture">The culture of the conversion.</param>
        /// <returns>
        ///     The value to be passed to the target dependency property.
        /// </returns>
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // NaN and negative infinity are let through unconverted; other doubles are truncated
            // to whole ticks, and a value outside the DateTime tick range throws.
            if (value is double && (!double.IsNaN(Conversions.ToDouble(value))))
            {
                if (!double.IsNegativeInfinity(Conversions.ToDouble(value)))
                {
                    return new System.DateTime(Conversions.ToLong(value));
                }
            }
            if (value is IEnumerable<double>)
            {
                var uiRanges = (IEnumerable<double>)value;
                // Each element is rounded to the nearest tick, and checked arithmetic turns an
                // out-of-range value into an OverflowException instead of a wrapped long.
                return uiRanges.Select(x => new System.DateTime(checked((long)Math.Round(x)))).ToList();
            }
            if (value is DataRange)
            {
                var dataRange = (DataRange)value;
                // The bounds are rounded the same way, so 10.6 becomes tick 11.
                return checked(new DateTimeRange(new System.DateTime((long)Math.Round(dataRange.Min)), new System.DateTime((long)Math.Round(dataRange.Max))));
            }
            // Otherwise return the source value without converting it...
            return value;
        }
		/// <summary>
		/// Converts a <see cref="System.DateTime"/> into a double value.
		/// </summary>
		/// <param name="value">A <see cref="System.DateTime"/>.</param>
		/// <param name="targetType">The <see cref="Type"/> to be produced. Ignored by this implementation.</param>
		/// <param name="parameter">A custom parameter. Ignored by this implementation.</param>
		/// <param name="culture">	The <see cref="System.Globalization.CultureInfo"/> to be used by the converter. Ignored by this implementation.</param>
		/// <returns></returns>
		public override object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            if (value is System.DateTime)
            {
                var dateTime = (System.DateTime)value;
                // Ticks above 2^53 lose precision as a double, so a round trip can move a date by
                // a few ticks.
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
                return new System.Windows.Media.DoubleCollection(uiDates.Select(x => (double)x.Ticks));
            }
            // Otherwise return the source value without converting it...
            return value;
		}

		#endregion
	}
}
