/*
 * Reads the Color out of a solid brush, and in reverse builds a frozen SolidColorBrush from a
 * Color, ArgbColor, nullable ArgbColor or color string. ConvertBack normalizes step by step: a
 * string becomes an ArgbColor, a nullable is unwrapped, an ArgbColor becomes a Color, and only a
 * Color at the end produces a brush; anything else gives null.
 */
using ixdeMex.Framework.Core.Media;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Converters
{
	public class BrushToColorConverter : MarkupExtensionConverter<BrushToColorConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			// Gradient and other non-solid brushes give null.
			if (value is SolidColorBrush)
			{
				result = ((SolidColorBrush)value).Color;
			}
			else
			{
				result = null;
			}
			return result;
		}

		private SolidColorBrush CreateBrush(Color color)
		{
			SolidColorBrush solidColorBrush = new SolidColorBrush(color);
			// Freezing makes the brush read-only and usable across threads.
			solidColorBrush.Freeze();
			return solidColorBrush;
		}

		public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value == null)
			{
				result = null;
			}
			else
			{
				if (value is string)
				{
					string text = Conversions.ToString(value);
					if (!string.IsNullOrEmpty(text))
					{
						// The string is handed to ArgbColor; an empty string stays a string,
						// matches no later check and ends as null.
						value = new ArgbColor(text);
					}
				}
				if (value is ArgbColor?)
				{
					ArgbColor? argbColor = (ArgbColor?)value;
					value = argbColor.Value;
				}
				if (value is ArgbColor)
				{
					ArgbColor argbColor2 = (ArgbColor)value;
					value = Color.FromArgb(argbColor2.A, argbColor2.R, argbColor2.G, argbColor2.B);
				}
				if (value is Color)
				{
					result = this.CreateBrush((Color)value);
				}
				else
				{
					result = null;
				}
			}
			return result;
		}
	}
}
