using System;
using System.ComponentModel;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts a value to a boolean value indicating whether
	/// the value is not equal to the converter parameter.
	/// </summary>
	public class IsNotEqualConverter : MarkupExtensionConverter<IsNotEqualConverter>
	{
        #region IValueConverter Implementation

        /// <summary>
        /// Converts one value into another, indicating whether
        /// the source object is not equal to the parameter.
        /// </summary>
        /// <param name="value">The source object to test.</param>
        /// <param name="targetType">Ignored by this implementation.</param>
        /// <param name="parameter">An object that has the potential to cause value to be assigned.</param>
        /// <param name="culture">Ignored by this implementation.</param>
        /// <returns>
        ///     true if parameter is not equal to value; otherwise, false.
        /// </returns>
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Cannot do any conversion if both of the two params are null
			if ((value == null) && (parameter == null))
			{
				// Two nulls count as equal, which is why this returns false.
				return false;
			}
			// If the value is null but the parameter is not, we can conclude that
			// the parameter is not equal to value
			else if ((value == null) && (parameter != null))
			{
				return true;
			}
			// If the parameter is null but the value is not, we can conclude that
			// the parameter is not equal to value
			else if ((value != null) && (parameter == null))
			{
				return true;
			}
			else
			{
				// Test whether the type of the parameter and the value are the same.
				var valueType = value.GetType();
				var paramType = parameter.GetType();
				
                // A parameter written in XAML usually arrives as a string, so it is converted to
                // the value's type before comparing; for example "5" becomes the int 5.
                if (!ReferenceEquals( valueType, paramType))
				{

					// First, obtain a type converter object
					// that might be able to perform a conversion
					var typeConverter = TypeDescriptor.GetConverter( valueType );

					// If the value of the parameter has a type converter that can
					// convert the value from a string representation, proceed with
					// the conversion.
					if (( typeConverter != null ) && ( typeConverter.CanConvertFrom( paramType )))
					{
						try
						{
							parameter = typeConverter.ConvertFrom( parameter );
						}
						catch (Exception)
						{
							// The parameter cannot be read as the value's type, so the two are unequal.
							return true;
						}
					}
				}

                // If no converter can take the parameter, an int value against a string parameter
                // is simply unequal, giving true.
                return !( Equals( value, parameter ));
            }
		}
        #endregion

    }
}
