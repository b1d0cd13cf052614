/*
 * Picks a foreground brush that stands out against a background color by passing the color and a
 * tuning number to ColorHelper.GetContrastColor. The color may be a Color or a color string;
 * anything unreadable is treated as white.
 */
using ixdeMex.Framework.WPF.Controls.Helpers;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ColorToForegroundBrushConverter : MarkupExtensionConverter<ColorToForegroundBrushConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			Color color = this.GetColorFromValue(RuntimeHelpers.GetObjectValue(value));
			// Default tuning value; a string parameter such as "0.3" replaces it, while parameters
			// of other types are ignored.
			double num = 0.1;
			if (parameter is string)
			{
				num = Conversions.ToDouble(parameter);
			}
			return new SolidColorBrush(ColorHelper.GetContrastColor(color, num));
		}

		private Color GetColorFromValue(object value)
		{
			Color color;
			if (value is Color)
			{
				color = (Color)value;
			}
			else
			{
				if (value is string)
				{
					string text = Conversions.ToString(value);
					if (!string.IsNullOrEmpty(text))
					{
						try
						{
							color = (Color)ColorConverter.ConvertFromString(text);
							return color;
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							Exception ex2 = ex;
							ProjectData.ClearProjectError();
						}
					}
				}
				// Reached for null, non-color, empty or unparseable input, so a bad value acts as
				// a white background.
				color = Colors.White;
			}
			return color;
		}
	}
}
