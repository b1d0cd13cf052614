/*
 * Builds a pattern brush from a multi-binding whose first value is a color and whose second is a
 * pattern style, leaving the drawing to BrushUtility.CreatePatternBrush. GetColor and GetStyle
 * each accept the typed value or a string and return null when they cannot produce one; either
 * null makes Convert return null. Values after the second are ignored.
 */
using ixdeMex.Framework.Core.Media;
using ixdeMex.Framework.Core.Utilities;
using ixdeMex.Framework.WPF.Media;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Converters
{
	public class PatternBrushConverter : MarkupExtensionMultiConverter<PatternBrushConverter>
	{
		public override object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			// Fewer than two bound values cannot supply both color and style.
			if (values.Count<object>() < 2)
			{
				result = null;
			}
			else
			{
				Color? color = this.GetColor(RuntimeHelpers.GetObjectValue(values[0]));
				PatternStyle? style = this.GetStyle(RuntimeHelpers.GetObjectValue(values[1]));
				if (color == null || style == null)
				{
					result = null;
				}
				else
				{
					result = BrushUtility.CreatePatternBrush(style.Value, color.Value, true);
				}
			}
			return result;
		}

		private Color? GetColor(object value)
		{
			Color? result;
			if (value is Color)
			{
				result = new Color?((Color)value);
			}
			else if (value is string)
			{
				// BrushUtility.GetColor returns a nullable Color, so its result is passed straight
				// through, null included.
				result = BrushUtility.GetColor(Conversions.ToString(value));
			}
			else
			{
				result = null;
			}
			return result;
		}

		private PatternStyle? GetStyle(object value)
		{
			PatternStyle? result;
			if (value is PatternStyle)
			{
				result = new PatternStyle?((PatternStyle)value);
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
							// Any exception from parsing the style name is swallowed below, and
							// the style becomes null.
							result = new PatternStyle?(EnumUtility.FromString<PatternStyle>(text, false));
							return result;
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							Exception ex2 = ex;
							ProjectData.ClearProjectError();
						}
					}
				}
				result = null;
			}
			return result;
		}
	}
}
