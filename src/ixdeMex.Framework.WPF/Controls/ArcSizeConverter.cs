/*
 * Turns a positive double diameter into the arc radius as a Size with half the diameter on both
 * axes. Any other input, including a boxed integer, gives an empty Size, and converting back does
 * nothing.
 */
using System;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Data;
namespace ixdeMex.Framework.WPF.Controls
{

	public class ArcSizeConverter : IValueConverter
	{

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object size;
			if (value is double && Conversions.ToDouble(value) > 0.0d)
			{
				size = new Size(Conversions.ToDouble(value) / 2.0d, Conversions.ToDouble(value) / 2.0d);
			}
			else
			{
				size = new Size();
			}

			return size;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}
