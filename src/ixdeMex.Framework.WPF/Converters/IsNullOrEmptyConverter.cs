using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter that converts an object to a boolean value.
	/// </summary>
	public class IsNullOrEmptyConverter : MarkupExtensionConverter<IsNullOrEmptyConverter>
	{

        #region Construction

        /// <summary>
        /// Standard constructor.
        /// </summary>
        public IsNullOrEmptyConverter()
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
                // return true
				return true;
			}
			else
			{
				// value is string
				if (value is string)
				{
                    // return length of string = 0
					return string.IsNullOrEmpty(Conversions.ToString(value));
				}
			    // value is enumerable
			    if (value is IEnumerable)
			    {
			        // iterate
			        var pEnumerator = ((IEnumerable)value).GetEnumerator();
			        
			        // Only the first MoveNext is needed: a single element proves the sequence is
			        // not empty, so the rest is never enumerated.
			        while (pEnumerator.MoveNext())
			        {
			            // if iteration runs return false
			            return false;
                    }
					// else return true
				    return true;
			    }
			}
			// otherwise
            
            return false;
		}

		#endregion
	}
}
