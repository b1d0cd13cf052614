/*
 * Formats a count of DateTime ticks as date text, and ConvertBack turns a DateTime back into
 * ticks.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
	public class TicksToDateTimeConverter : IValueConverter
	{
		private string _Format;

		object IValueConverter.Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// A string parameter overrides the format chosen at construction.
			string format = this._Format;
			if (parameter is string)
			{
				format = Conversions.ToString(parameter);
			}
			// Convert.ToInt64 accepts numeric types and numeric strings; null gives 0 ticks, the
			// minimum DateTime.
			DateTime dateTime = new DateTime(Convert.ToInt64(RuntimeHelpers.GetObjectValue(value)));
			return dateTime.ToString(format);
		}

		object IValueConverter.ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// ConvertBack needs a DateTime, not the formatted text; other values make the cast
			// throw.
			DateTime dateTime = (DateTime)value;
			return dateTime.Ticks;
		}

		public TicksToDateTimeConverter(string format = null)
		{
			// Without a format argument, dates print month/day/year; in a custom format "/" is the
			// culture's date separator.
			this._Format = ((format != null) ? format : "MM/dd/yyyy");
		}
	}
}
