/*
 * Maps a bound boolean to one of two objects, TrueValue or FalseValue, set in XAML. ProvideValue
 * returns this very instance, so each markup use keeps its own pair of values.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Data;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.Converters
{
	public class BoolValueConverter : MarkupExtension, IValueConverter
	{
		private object _TrueValue;

		private object _FalseValue;

		public object TrueValue
		{
			get
			{
				return this._TrueValue;
			}
			set
			{
				this._TrueValue = RuntimeHelpers.GetObjectValue(value);
			}
		}

		public object FalseValue
		{
			get
			{
				return this._FalseValue;
			}
			set
			{
				this._FalseValue = RuntimeHelpers.GetObjectValue(value);
			}
		}

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			// Conversions.ToBoolean also accepts numbers and strings such as "True"; a null value
			// converts to false and picks FalseValue.
			if (!Conversions.ToBoolean(value))
			{
				result = this.FalseValue;
			}
			else
			{
				result = this.TrueValue;
			}
			return result;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}

		/// <summary>
		/// Returning the element itself means the TrueValue and FalseValue set on it are the ones
		/// used at binding time.
		/// </summary>
		public override object ProvideValue(IServiceProvider serviceProvider)
		{
			return this;
		}
	}
}
