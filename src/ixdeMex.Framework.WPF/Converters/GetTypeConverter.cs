/*
 * Returns the runtime Type of the bound value, or null when the value is null; reverse conversion
 * throws NotSupportedException.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class GetTypeConverter : MarkupExtensionConverter<GetTypeConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value != null)
			{
				result = value.GetType();
			}
			else
			{
				result = value;
			}
			return result;
		}
	}
}
