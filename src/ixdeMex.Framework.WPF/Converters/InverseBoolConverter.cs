/*
 * Negates a bound value after converting it with the Visual Basic runtime's ToBoolean, so a boxed
 * true becomes false and the string "False" becomes true.
 */
using System;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
    public class InverseBoolConverter : MarkupExtensionConverter<InverseBoolConverter>
    {

        public override object Convert(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture )
        {
            return !Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(value);
        }
    }
}
