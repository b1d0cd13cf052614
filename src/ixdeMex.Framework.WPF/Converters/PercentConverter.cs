/*
 * Formats a fraction as a whole-number percent without the sign: 0.256 becomes 25.6, which the "0"
 * format rounds to "26".
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class PercentConverter : MarkupExtensionConverter<PercentConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			double num = Conversions.ToDouble(value) * 100.0;
			return num.ToString("0");
		}
	}
}
