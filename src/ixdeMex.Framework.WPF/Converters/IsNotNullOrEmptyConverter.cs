using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter that converts an object to a boolean value.
	/// </summary>
	public class IsNotNullOrEmptyConverter : MarkupExtensionConverter<IsNotNullOrEmptyConverter>
	{

		#region Construction

		/// <summary>
		/// Standard constructor.
		/// </summary>
		public IsNotNullOrEmptyConverter()
        {

        }

        #endregion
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
			// value is null
			if (value == null)
			{
				// return false
				return false;
			}
			else
			{
				// value is string
				if (value is string)
				{
                    // return whether the string is not empty
					return !string.IsNullOrEmpty(Conversions.ToString(value));
				}
			    // value is enumerable, iterate
			    if (value is IEnumerable)
			    {
			        var pEnumerator = ((IEnumerable)value).GetEnumerator();

			        // Only the first MoveNext is needed; one element is enough to return true.
			        while (pEnumerator.MoveNext())
			        {
			            // if iteration runs return true
			            return true;
                    }
					// else return false
					return false;
			    }
			}
			// otherwise
            
            return true;
		}

		#endregion
	}
}
