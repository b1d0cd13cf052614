/*
 * Converts string values to upper case and returns every other value, including null, unchanged.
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
    /// <summary>Converts a string to Upper Case.</summary>
    public class UpperCaseConverter : MarkupExtensionConverter<UpperCaseConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public UpperCaseConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // ToUpper uses the current thread's culture rather than the culture argument, so
            // culture-specific casing follows the thread.
            if (value != null && value is string)
                return Conversions.ToString(value).ToUpper();
            return value;
        }

        #endregion

    }

}
