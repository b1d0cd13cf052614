/*
 * Maps a Visibility to true only when Visible, and maps booleans back to Visibility, where false
 * gives Collapsed or, with the string parameter "hidden", Hidden. Values of other types pass
 * through unchanged in both directions.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
	public class TrueIfVisibleConverter : MarkupExtensionConverter<TrueIfVisibleConverter>
	{
		/// <summary>
		/// GetCollapsedState compares the lower-cased parameter with this text.
		/// </summary>
		public static readonly string HiddenParameter = "hidden";

		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value is Visibility)
			{
				Visibility Visibility = (Visibility)value;
				// Hidden and Collapsed both count as not visible.
				result = Visibility == Visibility.Visible;
			}
			else
			{
				result = value;
			}
			return result;
		}

		public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			if (value is bool)
			{
				Visibility visibility;
				if (!Conversions.ToBoolean(value))
				{
					visibility = this.GetCollapsedState(RuntimeHelpers.GetObjectValue(parameter));
				}
				else
				{
					visibility = Visibility.Visible;
				}
				result = visibility;
			}
			else
			{
				result = value;
			}
			return result;
		}

		protected Visibility GetCollapsedState(object parameter)
		{
			Visibility result;
			// The parameter is lower-cased first, so "Hidden" or "HIDDEN" also match; any other
			// parameter, including null, gives Collapsed.
			if (parameter is string && Operators.CompareString(Conversions.ToString(parameter).ToLower(), TrueIfVisibleConverter.HiddenParameter, false) == 0)
			{
				result = Visibility.Hidden;
			}
			else
			{
				result = Visibility.Collapsed;
			}
			return result;
		}
	}
}
