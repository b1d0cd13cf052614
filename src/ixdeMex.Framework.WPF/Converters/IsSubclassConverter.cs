using System;
using System.Windows.Data;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter class that converts an object instance to a boolean value, 
	/// indicating whether the object is a subclass of another type or is inherited from.
	/// </summary>
	public class IsSubclassConverter : MarkupExtensionConverter<IsSubclassConverter>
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
            Type pType;

			// With a null value or a parameter that is not a Type, the value is passed through
			// unchanged instead of a boolean.
			if ((value != null) && (parameter is Type))
			{
				if (!(value is Type))
				{
                    pType = value.GetType();
                }
				else
				{
                    pType = (Type)value;
                }

				// IsSubclassOf is strict, so a value of exactly the parameter type gives false,
				// and interface implementation is not counted.
				return pType.IsSubclassOf((Type)parameter);
			}
			else
			{
                return value;
            }
		}

		#endregion
	}
}
