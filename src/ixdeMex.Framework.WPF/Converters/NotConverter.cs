/*
 * Negates a boolean in both directions, so it works on two-way bindings; values that are not bool,
 * including null, pass through unchanged.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class NotConverter : MarkupExtensionConverter<NotConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			// Only boxed booleans are negated; a string such as "True" is returned as is.
			if (value is bool)
			{
				result = !Conversions.ToBoolean(value);
			}
			else
			{
				result = value;
			}
			return result;
		}

		public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value is bool)
			{
				result = !Conversions.ToBoolean(value);
			}
			else
			{
				result = value;
			}
			return result;
		}
	}
}
