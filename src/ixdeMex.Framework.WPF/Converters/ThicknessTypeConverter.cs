/*
 * Copies the four edge values between the WPF Thickness and the core data Thickness in both
 * directions. CanConvertFrom and CanConvertTo both accept only the WPF Thickness, which is the
 * source type for ConvertFrom and the target type for ConvertTo.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ThicknessTypeConverter : TypeConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(Thickness);
		}

		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
		{
			return destinationType == typeof(Thickness);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// Casts to the WPF Thickness, the only type CanConvertFrom accepts, and produces the
			// framework Thickness this converter is registered for.
			Thickness thickness = (Thickness)value;
			return new ixdeMex.Framework.Core.Data.Thickness(thickness.Left, thickness.Top, thickness.Right, thickness.Bottom);
		}

		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			// The value must be the core Thickness; any other type makes this cast throw.
			ixdeMex.Framework.Core.Data.Thickness thickness = (ixdeMex.Framework.Core.Data.Thickness)value;
			return new Thickness(thickness.Left, thickness.Top, thickness.Right, thickness.Bottom);
		}
	}
}
