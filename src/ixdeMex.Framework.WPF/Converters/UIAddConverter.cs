/*
 * Adds the integer converter parameter to the bound integer and clamps a negative result to zero.
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>Adds an int to an integer.</summary>
    public class UIAddConverter : MarkupExtensionConverter<UIAddConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public UIAddConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var addValue = Conversions.ToInteger(parameter);
            // The checked sum throws OverflowException instead of wrapping. For example, value 3
            // with parameter −5 gives −2, which is returned as 0.
            var newValue = checked(Conversions.ToInteger(value) + addValue);
            return ((newValue >= 0) ? newValue : 0);
        }

        #endregion

    }

}
