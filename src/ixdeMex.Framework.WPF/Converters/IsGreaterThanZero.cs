using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts a <see cref="int"/> object instance to a boolean value indicating whether the value
	/// is greater than zero or not. Values of other types leave the binding target unchanged.
	/// </summary>
	public class IsGreaterThanZero : MarkupExtensionConverter<IsGreaterThanZero>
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
			// Only a boxed int matches; long, double or a numeric string falls to DoNothing, which
			// leaves the target unchanged.
			if (value is int)
			{
				return Conversions.ToInteger(value) > 0;
			}

			// Otherwise leave the target value unchanged...
			return System.Windows.Data.Binding.DoNothing;
		}
        #endregion
    }
}
