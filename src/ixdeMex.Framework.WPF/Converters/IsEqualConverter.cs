using System;
using System.ComponentModel;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter that converts a value of any type to a boolean value by determining
	/// whether the passed in value is equal to the converter parameter.
	/// </summary>
	/// <remarks>
	/// If the types of the value and the converter parameter are not the same, attempts to
	/// convert the converter parameter to the type of value by using an appropriate
	/// type converter class.<para/>
	/// If the value object is null, and the converter parameter is also null returns true.<para/>
	/// If the value object is null and the converter parameter is not null, returns false.<para/>
	/// If the value object is not null and the converter parameter is null, returns false.<para/>
	/// If both value and converter parameter are not null, returns true, if converter parameter is equal to value,
	/// otherwise returns false.
	/// </remarks>
	public class IsEqualConverter : MarkupExtensionConverter<IsEqualConverter>
	{
        #region IValueConverter Implementation

        /// <summary>
        /// Converts one value into another, indicating whether
        /// the source object is equal to the parameter.
        /// </summary>
        /// <param name="value">The source object to test.</param>
        /// <param name="targetType">Ignored by this implementation.</param>
        /// <param name="parameter">An object that has the potential to cause value to be assigned.</param>
        /// <param name="culture">Ignored by this implementation.</param>
        /// <returns>
        ///     true if parameter is equal to value; otherwise, false.
        /// </returns>
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Cannot do any conversion if both of the two params are null
			if ((value == null) && (parameter == null))
			{
				return true;
			}
			// If the value is null but the parameter is not, we can conclude that
			// the parameter is not equal to value
			else if ((value == null) && (parameter != null))
			{
				return false;
			}
			// If the parameter is null but the value is not, we can conclude that
			// the parameter is not equal to value
			else if ((value != null) && (parameter == null))
			{
				return false;
			}
			else
			{
                // Test whether the type of the parameter and the value are the same.
                var valueType = value.GetType();
				var paramType = parameter.GetType();

                // A parameter of the wrong type is converted through the value type's
                // TypeConverter; text it cannot parse, such as "abc" for an int, is unequal.
                if (!ReferenceEquals(valueType, paramType))
				{
					// First, obtain a type converter object
					// that might be able to perform a conversion
					var typeConverter = TypeDescriptor.GetConverter(valueType);

					// If the value of the parameter has a type converter that can
					// convert the value from a string representation, proceed with
					// the conversion.
					if ((typeConverter != null) && (typeConverter.CanConvertFrom(paramType)))
					{
						try
						{
							parameter = typeConverter.ConvertFrom(parameter);
						}
						catch (Exception)
						{
							return false;
						}
					}
				}

                // Equals uses the value's own equality, so boxed numbers compare by value but
                // reference types without an override compare by identity.
                return Equals(value, parameter);
            }

		}


		/// <summary>
		/// Converts one value into another, by returning the parameter
		/// object if the value parameter is true.
		/// </summary>
		/// <param name="value">Ignored by this implementation.</param>
		/// <param name="targetType">The type of the target object to convert to.</param>
		/// <param name="parameter">The new value to be assigned to the source object.</param>
		/// <param name="culture">Ignored by this implementation.</param>
		/// <returns>
		///     parameter, if value is true;
		/// otherwise, <see cref="Binding.DoNothing">Binding.DoNothing</see>.
		/// </returns>
		public override object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            // Only return the parameter value if the input parameter
            // is set to true.
            if ((value is bool) && System.Convert.ToBoolean(value) && (parameter != null))
            {
                // Test whether the type of the parameter and the target type are the same.
                var paramType = parameter.GetType();
                // The parameter is converted to the binding's target type, so a radio button bound
                // with "Red" can write back an enum member.
                if (!ReferenceEquals(targetType, paramType))
                {
                    // First, obtain a type converter object
                    // that might be able to perform a conversion
                    var typeConverter = TypeDescriptor.GetConverter(targetType);

                    // If the value of the parameter has a type converter that can
                    // convert the value from a string representation, proceed with
                    // the conversion.
                    if ((typeConverter != null) && (typeConverter.CanConvertFrom(paramType)))
                        parameter = typeConverter.ConvertFrom(parameter);
                }

                return parameter;
            }
            else
            {
                // On false, DoNothing leaves the source unchanged, so unchecking one option never
                // clears the value set by another.
                return Binding.DoNothing;
            }
		}

        #endregion
    }
}
