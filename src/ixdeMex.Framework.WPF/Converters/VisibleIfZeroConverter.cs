/*
 * Reverses the zero test of VisibleIfNotZeroConverter: an int, float or double equal to zero gives
 * Visible, and non-zero numbers get the hidden state from GetCollapsedState.
 */
#region using

using System;
using System.Windows;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Visibility If Zero Converter
    /// </summary>
    public class VisibleIfZeroConverter : MarkupExtensionConverter<VisibleIfZeroConverter>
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
                return GetState(f == 0, parameter);
            }

            if (value is double)
            {
                double d = (double)value;
                return GetState(d == 0, parameter);
            }

            // Non-numeric values, null included, are hidden here as well, so for them the result
            // is the same as VisibleIfNotZeroConverter's, not its reverse.
            return GetCollapsedState(parameter);
        }

        private Visibility GetState(bool isZero, object parameter)
        {
            if (isZero)
                return Visibility.Visible;
            return GetCollapsedState(parameter);
        }

        /// <summary>
        /// A string parameter of "hidden" in any letter case yields Hidden; any other parameter
        /// yields Collapsed.
        /// </summary>
        protected Visibility GetCollapsedState(object parameter)
        {
            if (parameter is string && Microsoft.VisualBasic.CompilerServices.Conversions.ToString(parameter).ToLower() == "hidden")
                return Visibility.Hidden;
            return Visibility.Collapsed;
        }

    }

}
