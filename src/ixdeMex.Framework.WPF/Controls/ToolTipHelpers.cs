/*
 * Value converters for a circular display. One halves a size to find a rotation centre, one maps a
 * value between a minimum and a maximum onto a rotation angle, and one places a start point at the
 * top middle of a width. All read their inputs through the Visual Basic runtime Conversions
 * helpers, and none converts back.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class RotateTransformCentreConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A width of 40 gives a centre of 20.
            return Conversions.ToDouble(value) / 2d;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }

    public class RotateTransformConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            double value = Conversions.ToDouble(values[0]);
            double minimum = Conversions.ToDouble(values[1]);
            double maximum = Conversions.ToDouble(values[2]);
            double[] items = { value, minimum, maximum };
            // Any NaN or infinite input leaves the binding target unchanged.
            if (items.Any(x => double.IsNaN(x) || double.IsInfinity(x)))
                return Binding.DoNothing;
            // A range of 0 to 100 with value 25 gives 0.25, which is 90 degrees. Values outside
            // the range are not clamped, so 150 gives 540. An empty or reversed range gives a full
            // 360.
            double factor = maximum > minimum ? (value - minimum) / (maximum - minimum) : 1d;
            return 360d * factor;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    public class StartPointConverter : IValueConverter
    {
        [Obsolete]
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only a boxed double above zero counts: 40 gives (20, 0), while an int, zero or a
            // negative value gives the origin.
            if (value is double && Conversions.ToDouble(value) > 0d)
                return new Point(Conversions.ToDouble(value) / 2d, 0d);
            return new Point();
        }

        [Obsolete]
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}
