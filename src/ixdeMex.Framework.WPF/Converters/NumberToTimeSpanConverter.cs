/*
 * A two-way converter between a number and a TimeSpan, with the unit chosen by the NumberType
 * property (Minutes by default). Convert passes the number through the matching TimeSpan factory,
 * and ConvertBack reads the matching Total property, so a round trip stays in the same unit: 90
 * minutes becomes 01:30:00 and back to 90. If the factory throws, Convert returns TimeSpan.Zero
 * instead of failing the binding.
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
    /// <summary>Converts number values into a timespan structure.</summary>
    public class NumberToTimeSpanConverter : IValueConverter
    {
        public enum NumberValueType
        {
            Days,
            Hours,
            Minutes,
            Seconds,
            Milliseconds
        }

        private NumberValueType _NumberType;

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public NumberToTimeSpanConverter() : base()
        {
            // Minutes is the default unit when NumberType is not set.
            NumberType = NumberValueType.Minutes;
        }
        #endregion

        /// <summary>Number value type.</summary>
        public NumberValueType NumberType
        {
            get { return _NumberType; }
            set { _NumberType = value; }
        }

        #region "Converter"

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double dblVal = Conversions.ToDouble(value);
            TimeSpan converted = TimeSpan.Zero;

            // The factories throw OverflowException for values beyond TimeSpan's range and
            // ArgumentException for NaN; in either case converted stays at Zero.
            try
            {
                converted = GetTimeSpan(dblVal);
            }
            catch (Exception ex)
            {
                // These Visual Basic runtime calls set and then clear the project error state for
                // the caught exception, so nothing is rethrown.
                ProjectData.SetProjectError(ex);
                var e = ex;
                ProjectData.ClearProjectError();
            }

            return converted;
        }

        private TimeSpan GetTimeSpan(double value)
        {
            switch (NumberType)
            {
                case NumberValueType.Days:
                    return TimeSpan.FromDays(value);
                case NumberValueType.Hours:
                    return TimeSpan.FromHours(value);
                case NumberValueType.Minutes:
                    return TimeSpan.FromMinutes(value);
                case NumberValueType.Seconds:
                    return TimeSpan.FromSeconds(value);
                case NumberValueType.Milliseconds:
                    return TimeSpan.FromMilliseconds(value);
                default:
                    // This branch is reached only if NumberType holds an integer outside the
                    // enum's members.
                    return TimeSpan.Zero;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not a TimeSpan throws InvalidCastException, and null throws
            // NullReferenceException when unboxed.
            var ts = (TimeSpan)value;
            return GetNumber(ts);
        }

        private object GetNumber(TimeSpan value)
        {
            switch (NumberType)
            {
                case NumberValueType.Days:
                    // The Total properties return fractional doubles, so 36 hours gives 1.5 days.
                    return value.TotalDays;
                case NumberValueType.Hours:
                    return value.TotalHours;
                case NumberValueType.Minutes:
                    return value.TotalMinutes;
                case NumberValueType.Seconds:
                    return value.TotalSeconds;
                case NumberValueType.Milliseconds:
                    return value.TotalMilliseconds;
                default:
                    // This is returned as a boxed int 0, unlike the double returned by every other
                    // branch.
                    return 0;
            }
        }

        #endregion

    }

}
