/*
 * Converts between an angle in radians and degree-minute-second text such as "28-38-52", for use
 * as a binding converter. Convert goes from radians to decimal degrees, then to a packed double
 * that holds minutes and seconds in its decimal places (28.3852 for 28°38'52"), and finally to
 * text. ConvertBack splits the text on '-' back into a packed double, unpacks it to decimal
 * degrees in DMStoDD, and converts that to radians. The formatting steps carry 60 seconds into
 * minutes and 60 minutes into degrees, and they wrap degrees at 360.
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
    /// <summary>Converts a radian value into a formatted Degree Minute Second value (DMS).</summary>
    public class DMSConverter : MarkupExtensionConverter<DMSConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public DMSConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null source returns null before any numeric conversion is tried.
            if (value == null)
                return null;
            return RADtoFormattedDMS2(Conversions.ToDouble(value));
        }

        public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value is turned into its text form and then parsed. A string is passed through
            // as it is.
            return FormattedDMS2toRAD(Conversions.ToString(value));
        }

        #endregion

        #region "Formatting Methods"

        /// <summary>Converts a radian value to a formatted DMS2 value.</summary>
        /// <param name="Rad">The radian.</param>
        protected static string RADtoFormattedDMS2(double Rad)
        {
            return SexiToFormatedDMS2(RADtoDMS(Rad));
        }

        protected static double RADtoDMS(double Radians, int decimalSeconds = 0)
        {
            return DDtoDMS(RADtoDD(Radians));
        }

        protected static double RADtoDD(double inputRAD)
        {
            // Degrees are radians × 180 / π, so π/2 gives 90.
            return inputRAD * 180 / 3.141592653589793d;
        }

        protected static double DDtoRAD(double inputDD)
        {
            return inputDD / 180d * 3.141592653589793d;
        }

        /// <summary>
        /// Packs an angle as D.MMSSsss. For example, 28.6478 gives degrees 28, minutes
        /// floor(0.6478×60) = 38 and seconds (0.6478 − 38/60)×3600 ≈ 52.08, so the result is 28 +
        /// 0.38 + 0.005208 = 28.385208.
        /// </summary>
        protected static double DDtoDMS(double DD)
        {
            int sign = 1;
            if (DD < 0d)
            {
                sign = -1;
                // The sign is removed first so that Math.Floor works on the magnitude; otherwise
                // −28.6 would floor to −29.
                DD = Math.Abs(DD);
            }
            double degrees = Math.Floor(DD);
            double deci = DD - degrees;
            double mins = Math.Floor(deci * 60d);
            double seconds = (deci - mins / 60d) * 60 * 60;
            // Rounding to 8 places absorbs floating-point error, so a value such as 59.9999999999
            // becomes 60 and is then carried into the minutes.
            seconds = Math.Round(seconds, 8);
            if (seconds >= 60d)
            {
                seconds = seconds - 60d;
                mins = mins + 1d;
            }
            if (mins >= 60d)
            {
                mins = mins - 60d;
                degrees = degrees + 1d;
            }
            // Wraps an angle that carries up to 360 back to 0.
            if (degrees >= 360d)
            {
                degrees = degrees - 360d;
            }
            return ((sign * (degrees + mins / 100d + seconds / 10000d)));
        }

        /// <summary>
        /// Turns a packed D.MMSS value into "D-MM-SS" text. Formatting to four decimals rounds the
        /// seconds, which can produce 60 in a field. For example, 28.38596 formats as "28.3860",
        /// which gives seconds 60 and is then carried to "28-39-00".
        /// </summary>
        protected static string SexiToFormatedDMS2(double Sexi)
        {
            int sign = 1;
            if (Sexi < 0d)
            {
                sign = -1;
                Sexi = Math.Abs(Sexi);
            }
            String FormattedDMS = Sexi.ToString("0.0000", CultureInfo.InvariantCulture);
            // InStr is 1-based, so pos equals the 0-based index just after the '.', which is where
            // Substring starts reading the two minute digits.
            int pos = Strings.InStr(FormattedDMS, ".");
            double Degree = Math.Floor(Sexi);
            int x1 = Conversions.ToInteger(FormattedDMS.Substring(pos, 2));
            int x2 = Conversions.ToInteger(FormattedDMS.Substring(pos + 2, 2));
            if (x2 >= 60)
            {
                x2 = x2 - 60;
                x1 += 1;
            }
            if (x1 >= 60)
            {
                x1 = x1 - 60;
                Degree = Degree + 1d;
            }
            if (Degree >= 360d)
            {
                Degree = Degree - 360d;
            }
            // Format "00" zero-pads the minutes and seconds, so 5 minutes becomes "05".
            FormattedDMS = Degree.ToString() + "-" + Strings.Format(x1, "00") + "-" + Strings.Format(x2, "00");
            if (sign == -1)
                FormattedDMS = "-" + FormattedDMS;
            return FormattedDMS;
        }

        protected static double FormattedDMS2toRAD(string FormattedDMS)
        {
            double functionReturnValue;
            // Empty text maps to 0 radians.
            if (FormattedDMS == "")
            {
                functionReturnValue = 0.0;
            }
            else
            {
                string[] tmpString;
                // A leading minus sign is taken off before the split and applied to the whole
                // value, so negative text such as "-28-38-52" parses.
                double sign = 1d;
                if (FormattedDMS.StartsWith("-", StringComparison.Ordinal))
                {
                    sign = -1d;
                    FormattedDMS = FormattedDMS.Substring(1);
                }
                tmpString = Strings.Split(FormattedDMS, "-");
                // Each field is read as an integer and repacked as D.MMSS, so "28-38-52" becomes
                // 28.3852 before conversion. Text with fewer than three '-'-separated fields
                // throws IndexOutOfRangeException on the index.
                functionReturnValue = DMStoRAD(sign * (Conversions.ToInteger(tmpString[0]) + (Conversions.ToInteger(tmpString[1]) / 100d) + (Conversions.ToInteger(tmpString[2]) / 10000d)));
            }
            return functionReturnValue;
        }

        protected static double DMStoRAD(double dms)
        {
            return DDtoRAD(DMStoDD(dms));
        }

        protected static double DMStoDD(double dms)
        {
            // Unpacks D.MMSS into decimal degrees. For 28.3852 the text is "28.385200000000": the
            // integer part gives 28, the next two digits give 38, and the rest becomes
            // "52.00000000", so the result is 28 + 38/60 + 52/3600 ≈ 28.6478.
            String FormattedDMS = Math.Abs(dms).ToString("0.000000000000", CultureInfo.InvariantCulture);
            int x1;
            x1 = Strings.InStr(FormattedDMS, ".");
            double Degree = Conversion.Val(FormattedDMS.Substring(0, x1 - 1));
            double min = Conversion.Val(FormattedDMS.Substring(x1, 2));
            String tmpSec = FormattedDMS.Substring(x1 + 2);
            tmpSec = tmpSec.Substring(0, 2) + "." + tmpSec.Substring(2);
            double sec = Conversion.Val(tmpSec);
            // Math.Sign puts back the sign that Math.Abs removed; an input of 0 gives 0.
            return Math.Sign(dms) * (Degree + min / 60 + sec / 3600);
        }
        #endregion

    }

}
