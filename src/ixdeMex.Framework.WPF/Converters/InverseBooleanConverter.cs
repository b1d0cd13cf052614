/*
 * Negates a bound value for bool targets only, converting it first with the Visual Basic runtime's
 * ToBoolean; converting back is not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{

    public class InverseBooleanConverter : IValueConverter
    {

        public object Convert(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture )
        {
            // The type comparison is exact, so a bool? target is rejected along with every
            // non-boolean target.
            if( targetType != typeof( bool ) )
            {
                throw new InvalidOperationException( "The target must be a boolean" );
            }

            return !Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(value);
        }

        public object ConvertBack(
            object value,
            Type targetType,
            object parameter,
            CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }
}
