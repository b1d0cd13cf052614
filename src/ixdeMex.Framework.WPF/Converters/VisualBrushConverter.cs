/*
 * Wraps any Visual in a VisualBrush that paints it at its own size, since Stretch.None turns off
 * scaling; non-visual values give null.
 */
using System;
using System.Globalization;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Converters
{
	public class VisualBrushConverter : MarkupExtensionConverter<VisualBrushConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value is Visual)
			{
				VisualBrush visualBrush = new VisualBrush((Visual)value);
				visualBrush.Stretch = Stretch.None;
				result = visualBrush;
			}
			else
			{
				result = null;
			}
			return result;
		}
	}
}
