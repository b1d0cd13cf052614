/*
 * Supports radio-button style bindings: Convert reports whether the bound value equals the
 * parameter, and ConvertBack returns the parameter only when checked.
 */
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
	public class EnumToBooleanConverter : MarkupExtensionConverter<EnumToBooleanConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value == null)
			{
				result = false;
			}
			else
			{
				// Equals is type-sensitive, so a string parameter never equals an enum value; the
				// parameter must be a typed value.
				result = value.Equals(RuntimeHelpers.GetObjectValue(parameter));
			}
			return result;
		}

		public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			// Unchecking returns Binding.DoNothing, so the source keeps the value written by
			// whichever option was checked.
			if (value == null || !value.Equals(true))
			{
				result = Binding.DoNothing;
			}
			else
			{
				result = parameter;
			}
			return result;
		}
	}
}
