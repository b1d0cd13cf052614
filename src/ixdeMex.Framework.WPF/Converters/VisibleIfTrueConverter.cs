/*
 * A two-way converter between a boolean and a Visibility that shows the element when the value is
 * true. A false value collapses the element, or hides it when the parameter matches
 * HiddenParameter in any letter case. ConvertBack returns true only for Visible.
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
    public class VisibleIfTrueConverter : MarkupExtensionConverter<VisibleIfTrueConverter>
    {
        #region "Constructor(s)"

        /// <summary>
        /// The parameter is lower-cased before it is compared with this value, so the value must
        /// stay lower case or Hidden can never be chosen.
        /// </summary>
        public static readonly string HiddenParameter = "hidden";

        /// <summary>Constructor.</summary>
        public VisibleIfTrueConverter() : base()
        {
        }

        #endregion

        #region "Converter Methods"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any input that is not a boolean, including null, returns UnsetValue, so the binding
            // falls back to its FallbackValue or the property default.
            if (!(value is bool))
                return DependencyProperty.UnsetValue;
            return Conversions.ToBoolean(value) ? Visibility.Visible : GetCollapsedState(parameter);
        }

        public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(value is Visibility))
                return DependencyProperty.UnsetValue;
            // Both Hidden and Collapsed map back to false.
            return (Visibility)value == Visibility.Visible;
        }

        protected Visibility GetCollapsedState(object parameter)
        {
            return (parameter is string && Conversions.ToString(parameter).ToLower() == HiddenParameter) ? Visibility.Hidden : Visibility.Collapsed;
        }

        #endregion

    }

}
