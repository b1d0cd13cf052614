/*
 * Uses the bound value as a resource key and looks it up from the current application; a null key
 * yields null.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
	public class AppResourceConverter : MarkupExtensionConverter<AppResourceConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value != null)
			{
				// TryFindResource returns null instead of throwing when no resource matches the
				// key.
				result = Application.Current.TryFindResource(RuntimeHelpers.GetObjectValue(value));
			}
			else
			{
				result = null;
			}
			return result;
		}
	}
}
