/*
 * Gives a TimeSpan as its tick count in double form, where one second is 10,000,000 ticks; values
 * that are not TimeSpan pass through unchanged.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class TimeSpanToDoubleConverter : MarkupExtensionConverter<TimeSpanToDoubleConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value is TimeSpan)
			{
				TimeSpan timeSpan = (TimeSpan)value;
				result = (double)timeSpan.Ticks;
			}
			else
			{
				result = value;
			}
			return result;
		}
	}
}
