using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter that converts <see cref="System.DateTime"/> objects to 64-bit integers and vice versa.
	/// </summary>
	public class DateTimeToTicksConverter : MarkupExtensionConverter<DateTimeToTicksConverter>
	{
		#region Contructors

        /// <summary>
		/// Standard constructor.
		/// </summary>
		public DateTimeToTicksConverter()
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
            // ToDate accepts a DateTime or a parseable string; null gives DateTime's default, so
            // it converts to 0 ticks.
            var dateTime = Conversions.ToDate(value);
            return dateTime.Ticks;
		}

		/// <summary>
		/// Converts a value.
		/// </summary>
		/// <param name="value">The value that is produced by the binding target.</param>
		/// <param name="targetType">The type to convert to.</param>
		/// <param name="parameter">The converter parameter to use.</param>
		/// <param name="culture">The culture to use in the converter.</param>
		/// <returns>
		/// A converted value. If the method returns null, the valid null value is used.
		/// </returns>
		public override object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Ticks outside the valid DateTime range throw ArgumentOutOfRangeException.
			return new DateTime(Conversions.ToLong(value));
        }
		#endregion
	}
}
