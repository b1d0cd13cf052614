/*
 * Adds the bound value and the parameter as doubles and returns the sum, with any negative sum
 * clamped to zero.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class AddConverter : MarkupExtensionConverter<AddConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			double num = Conversions.ToDouble(value) + Conversions.ToDouble(parameter);
			double result;
			// Value 5 and parameter -8 give -3, so 0.0 is returned.
			if (num < 0.0)
			{
				result = 0.0;
			}
			else
			{
				result = num;
			}
			return result;
		}
	}
}
