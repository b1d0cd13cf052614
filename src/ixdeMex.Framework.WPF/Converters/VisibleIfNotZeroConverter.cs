/*
 * Maps an int, float or double to Visible when it is non-zero and to the hidden state from
 * GetCollapsedState when it is zero. Any other value, null included, also gets the hidden state.
 */
#region using

using System;
using System.Windows;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Visibility If Not Zero Converter
    /// </summary>
    public class VisibleIfNotZeroConverter : MarkupExtensionConverter<VisibleIfNotZeroConverter>
    {

        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value is int)
            {
                int i = (int)value;
                return GetState(i == 0, parameter);
            }

            if (value is float)
            {
                float f = (float)value;
                // NaN is not equal to 0, so a NaN float or double gives Visible.
                return GetState(f == 0, parameter);
            }

            if (value is double)
            {
                double d = (double)value;
                return GetState(d == 0, parameter);
            }

            return GetCollapsedState(parameter);
        }

        private Visibility GetState(bool isZero, object parameter)
        {
            if (isZero)
                return GetCollapsedState(parameter);
            return Visibility.Visible;
        }

        /// <summary>
        /// A string parameter equal to "hidden" in any letter case selects Hidden, which keeps the
        /// layout space; any other parameter selects Collapsed.
        /// </summary>
        protected Visibility GetCollapsedState(object parameter)
        {
            if (parameter is string && Microsoft.VisualBasic.CompilerServices.Conversions.ToString(parameter).ToLower() == "hidden")
                return Visibility.Hidden;
            return Visibility.Collapsed;
        }
    }
}
