/*
 * A one-way binding converter that reports whether a date falls Monday through Friday; converting
 * back is not supported.
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Globalization;
using System.Windows.Data;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
    public class DateIsWeekdayConverter : IValueConverter
    {
        public DateIsWeekdayConverter()
        {
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var dateValue = Conversions.ToDate(value);
            // Input is coerced with the Visual Basic ToDate conversion, which throws for values it
            // cannot read. Only Saturday and Sunday give false, whatever the culture.
            return (dateValue.DayOfWeek != DayOfWeek.Saturday && dateValue.DayOfWeek != DayOfWeek.Sunday);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

    }
}
