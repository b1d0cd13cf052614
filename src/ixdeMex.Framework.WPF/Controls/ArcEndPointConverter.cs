/*
 * Computes where a progress arc ends on a circle of the given diameter, from diameter, value,
 * minimum and maximum, starting at the top and running clockwise. Any NaN or infinite input leaves
 * the target unchanged through Binding.DoNothing.
 */
using System;
using System.Globalization;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Data;
namespace ixdeMex.Framework.WPF.Controls
{

	public class ArcEndPointConverter : IMultiValueConverter
	{

		public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
		{
			object arcEndPoint;
			var diameter = Conversions.ToDouble(values[0]);
			var value = Conversions.ToDouble(values[1]);
			var minimum = Conversions.ToDouble(values[2]);
			var maximum = Conversions.ToDouble(values[3]);
			var array = new[] { diameter, value, minimum, maximum };
			if (array.Any(x => double.IsNaN(x) | double.IsInfinity(x)))
			{
				arcEndPoint = Binding.DoNothing;
			}
			else
			{
				if (values.Length == 5)
				{
					var angle = Conversions.ToDouble(values[4]);
					// A fifth value that is finite and positive replaces value with (maximum −
					// minimum) times that value.
					if (!double.IsNaN(angle) && !double.IsInfinity(angle) && angle > 0.0d)
						value = (maximum - minimum) * angle;
				}

				// An empty or reversed range counts as a full circle.
				var percentage = maximum > minimum ? (value - minimum) / (maximum - minimum) : 1.0d;
				var angle1 = 360.0d * percentage * (Math.PI / 180.0d);
				var p0 = new Point(diameter / 2.0d, diameter / 2.0d);
				var rad = diameter / 2.0d;
				var y1 = Math.Cos(angle1) * rad;
				var x1 = Math.Sin(angle1) * rad;
				// Y is subtracted so that zero points up. For example, diameter 100 and percentage
				// 0.25 give angle π/2 and the point (100, 50).
				arcEndPoint = new Point(p0.X + x1, p0.Y - y1);
			}

			return arcEndPoint;
		}

		public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
		{
			throw new NotSupportedException();
		}
	}
}
