using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts an object to the value of its negative value.
	/// </summary>
	public class NegateConverter : MarkupExtensionConverter<NegateConverter>
	{
        #region IValueConverter Implementation

        /// <summary>
        /// Modifies the source data before passing it to the target for display in the UI.
        /// </summary>
        /// <param name="value">The source data being passed to the target.</param>
        /// <param name="targetType">The <see cref="Type"/> of data expected by the target dependency property.</param>
        /// <param name="parameter">	An optional parameter to be used in the converter logic.</param>
        /// <param name="culture">The culture of the conversion.</param>
        /// <returns>
        ///     The value to be passed to the target dependency property.
        /// </returns>
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Null gives 0 back, numeric strings are parsed, and other types throw
			// InvalidCastException; the result is always a double.
			return -Conversions.ToDouble(value);
        }

		#endregion
	}
}
