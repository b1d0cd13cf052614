/*
 * Turns a numeric bound value into a pixel GridLength; null converts to zero and a non-numeric
 * string throws.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
	public class GridLengthConverter : MarkupExtensionConverter<GridLengthConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return new GridLength(Conversions.ToDouble(value));
		}
	}
}
