/*
 * Reports whether the bound value's runtime type is exactly the Type given as parameter; derived
 * types do not match, and a null value or parameter gives false.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
	public class IsTypeConverter : MarkupExtensionConverter<IsTypeConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			Type type = parameter as Type;
			if (value == null || type == null)
			{
				result = false;
			}
			else
			{
				result = (value.GetType() == type);
			}
			return result;
		}
	}
}
