/*
 * Turns a color given as Color, ArgbColor, nullable ArgbColor or text into a frozen
 * SolidColorBrush, and ConvertBack reads the Color back out of a solid brush. Convert uses the
 * same normalizing chain as BrushToColorConverter's ConvertBack, then adds a last step: any other
 * value is turned into text and parsed by the WPF ColorConverter, which accepts named colors and
 * hex forms.
 */
using ixdeMex.Framework.Core.Media;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Media;
using ColorConverter = System.Windows.Media.ColorConverter;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ColorToBrushConverter : MarkupExtensionConverter<ColorToBrushConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value == null)
			{
				result = null;
			}
			else
			{
				// A non-empty string becomes an ArgbColor; an empty one passes every check and
				// reaches the text fallback, where it also gives null.
				if (value is string)
				{
					string text = Conversions.ToString(value);
					if (!string.IsNullOrEmpty(text))
					{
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
					// Fallback for types none of the checks matched; a parse failure is swallowed
					// and the result is null.
					string text2 = value.ToString();
					if (!string.IsNullOrEmpty(text2))
					{
						try
						{
							Color color = (Color)ColorConverter.ConvertFromString(text2);
							result = this.CreateBrush(color);
							return result;
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							Exception ex2 = ex;
							ProjectData.ClearProjectError();
						}
					}
					result = null;
				}
			}
			return result;
		}

		/// <summary>
		/// Frozen brushes are read-only and can be shared across threads.
		/// </summary>
		private SolidColorBrush CreateBrush(Color color)
		{
			SolidColorBrush solidColorBrush = new SolidColorBrush(color);
			solidColorBrush.Freeze();
			return solidColorBrush;
		}

		public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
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
	}
}
