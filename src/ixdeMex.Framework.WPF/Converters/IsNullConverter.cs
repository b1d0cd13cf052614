/*
 * Yields true only when the bound value is null; reverse conversion throws NotSupportedException.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class IsNullConverter : MarkupExtensionConverter<IsNullConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return value == null;
		}
	}
}
