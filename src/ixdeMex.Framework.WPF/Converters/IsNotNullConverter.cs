/*
 * Yields true when the bound value is non-null and false otherwise; reverse conversion is not
 * supported.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class IsNotNullConverter : MarkupExtensionConverter<IsNotNullConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return value != null;
		}
	}
}
