/*
 * A two-way converter between a boolean and a Visibility that shows the element when the value is
 * false. A true value hides it: collapsed by default, or hidden when the parameter is the string
 * "hidden" in any letter case. ConvertBack maps Visible to false and both Hidden and Collapsed to
 * true.
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Globalization;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>Converts a boolean value to a <see cref="System.Windows.Visibility"/> value.</summary>
    public class VisibleIfFalseConverter : MarkupExtensionConverter<VisibleIfFalseConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public VisibleIfFalseConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any input that is not a boolean, including null, returns UnsetValue, so the binding
            // falls back to its FallbackValue or the property default.
            if (!(value is bool))
                return DependencyProperty.UnsetValue;
            return Conversions.ToBoolean(value) ? GetCollapsedState(parameter) : Visibility.Visible;
        }

        public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(value is Visibility))
                return DependencyProperty.UnsetValue;
            return (Visibility)value != Visibility.Visible;
        }

        protected Visibility GetCollapsedState(object parameter)
        {
            // Hidden keeps the element's layout space and Collapsed frees it; a null or unmatched
            // parameter gives Collapsed.
            return (parameter is string && Conversions.ToString(parameter).ToLower() == "hidden") ? Visibility.Hidden : Visibility.Collapsed;
        }

        #endregion

    }

}
