/*
 * Uses the converter parameter as a composite format string for the multi-binding values, so "{0}
 * of {1}" with values 3 and 10 gives "3 of 10".
 */
using System;

namespace ixdeMex.Framework.WPF.Converters
{
    public class StringFormatMultiConverter : MarkupExtensionMultiConverter<StringFormatMultiConverter>
    {

        public override object Convert(
            object[] values,
            Type targetType,
            object parameter,
            System.Globalization.CultureInfo culture )
        {
            var format = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(parameter);
            if( string.IsNullOrEmpty( format ) )
            {
                return null;
            }

            // Values fill placeholders by index; string.Format throws FormatException when a
            // placeholder index is not below the number of values.
            return string.Format( format, values );
        }
    }
}
