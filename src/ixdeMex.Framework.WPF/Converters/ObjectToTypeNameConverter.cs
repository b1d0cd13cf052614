using System;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts a value to the string value of the type of that value. 
	/// </summary>
	public class ObjectToTypeNameConverter : MarkupExtensionConverter<ObjectToTypeNameConverter>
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
            if (value == null)
            {
                return null;
            }

            var valueType = value.GetType();

            // GetType on a non-null object never returns null, so the simple name is returned
            // here, without namespace, and generic types keep the arity suffix, as in "List`1".
            return !ReferenceEquals(valueType, null) ? valueType.Name : null;
        }

        #endregion
    }
}
