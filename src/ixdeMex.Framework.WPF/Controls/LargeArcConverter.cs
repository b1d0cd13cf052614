/*
 * Reports whether an arc covers more than half the circle. It returns true when (values[0] −
 * values[1]) / (values[2] − values[1]) exceeds 0.5; for example, 75, 0 and 100 give 0.75 and true.
 * Any NaN or infinite input gives Binding.DoNothing.
 */
using System;
using System.Globalization;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Data;
namespace ixdeMex.Framework.WPF.Controls
{

	public class LargeArcConverter : IMultiValueConverter
	{

		public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
		{
			object largeArc;
			var diameter = Conversions.ToDouble(values[0]);
			var value = Conversions.ToDouble(values[1]);
			var maximum = Conversions.ToDouble(values[2]);
			var array = new[] { diameter, value, maximum };
			if (array.Any(x => double.IsNaN(x) | double.IsInfinity(x)))
			{
				largeArc = Binding.DoNothing;
			}
			else
			{
				if (values.Length == 4)
				{
					var angle = Conversions.ToDouble(values[3]);
					// A fourth value that is finite and positive replaces the first with
					// (values[2] − values[1]) times that value.
					if (!double.IsNaN(angle) && !double.IsInfinity(angle) && angle > 0.0d)
						diameter = (maximum - value) * angle;
				}

				// If values[2] does not exceed values[1], the fraction is 1 and the result is
				// true.
				var percentage = maximum > value ? (diameter - value) / (maximum - value) : 1.0d;
				largeArc = percentage > 0.5d;
			}

			return largeArc;
		}

		public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
		{
			throw new NotSupportedException();
		}
	}
}
