/*
 * Combines multi-binding values with a logical AND, returning true only when there is at least one
 * value and every value is a bool set to true.
 */
using System;
using System.Linq;

namespace ixdeMex.Framework.WPF.Converters
{
    public class MultiBoolConverter : MarkupExtensionMultiConverter<MultiBoolConverter>
    {

        public override object Convert(
            object[] values,
            Type targetType,
            object parameter,
            System.Globalization.CultureInfo culture )
        {
            // Null, an empty array, or any non-bool entry such as the string "true" gives false
            // rather than an error.
            if( values != null &&
                values.Length > 0 &&
                values.All( ( x ) => x is bool ) )
            {
                return values.All( ( x ) => Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(x) );
            }

            return false;
        }

    }

}
