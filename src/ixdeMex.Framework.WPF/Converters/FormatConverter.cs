/*
 * Formats a bound value with a composite format string passed as the converter parameter. When the
 * value is a double and the string contains the ":NoRounding" marker, GetExactValueFormatString
 * first rewrites each marked token. The value is truncated to the decimal count StringHelper reads
 * from the token, formatted with the unmarked token, and that text replaces the token. The
 * rewritten string is then passed to string.Format with the converter's culture.
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using ixdeMex.Framework.WPF.Helpers;
using System.Globalization;
using ixdeMex.Framework.Core;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Converts to data into a string given a format string.
    /// </summary>
    public class FormatConverter : MarkupExtensionConverter<FormatConverter>
    {
        /// <summary>
        /// This is the marker that requests truncation instead of rounding; it is set once in the
        /// constructor.
        /// </summary>
        private readonly string NoRoundingToken;

        public FormatConverter() : base()
        {
            NoRoundingToken = ":NoRounding";
        }

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string formatString = parameter as string;
            if (!string.IsNullOrEmpty(formatString))
            {
                // Only boxed doubles take the truncating path; a float or decimal is formatted
                // with normal rounding.
                if (formatString.Contains(NoRoundingToken) && value is double)
                {
                    formatString = GetExactValueFormatString(Conversions.ToDouble(value), formatString, culture);
                }
                // string.Format throws FormatException if the format string is malformed.
                return string.Format(culture, formatString, value);
            }
            // With no format string the value is passed to ToString, so a null value gives null.
            return value?.ToString();
        }

        #region "Helper Methods"

        protected string GetExactValueFormatString(double value, string formatString, CultureInfo culture)
        {
            var tokens = StringHelper.GetFormatTokens(formatString);
            for (int i = 0; i <= tokens.Length - 1; i++)
            {
                string token = tokens[i];
                if (token.Contains(NoRoundingToken))
                {
                    string t = token.Replace(NoRoundingToken, string.Empty);
                    StringHelper.GetVarNumberFromToken(t);
                    var fmtChars = StringHelper.GetFormatterFromToken(t);
                    // A token with no recognised formatter is left as it is in the format string.
                    if (fmtChars is object)
                    {
                        int dc = StringHelper.GetDecimalCountFromToken(t);
                        double fullValueFromFormat = Truncate(value, dc);
                        string res = string.Format(culture, t, fullValueFromFormat);
                        // The token is replaced by finished text, so the later string.Format sees
                        // literal characters there while any other placeholders still format
                        // normally.
                        formatString = formatString.Replace(token, res);
                    }
                }
            }
            return formatString;
        }

        private double Truncate(double value, int digits)
        {
            // For 1.239 with 2 digits, the scale is 100, 123.9 truncates to 123, and the result is
            // 1.23. Math.Truncate moves toward zero, so −1.239 gives −1.23.
            double scale = Math.Pow(10, digits);
            return Math.Truncate(value * scale) / scale;
        }

        #endregion

    }
}
