/*
 * Converts angles between radians and text such as 12º 30' 45". In between it packs degrees,
 * minutes and seconds into one double as D + M/100 + S/10000, so 12°30'45" is 12.3045; DDtoDMS
 * produces that form and the other steps read it by digit position. Convert goes radians, decimal
 * degrees, packed value, text; ConvertBack strips the symbols, rebuilds the packed value and
 * unpacks it to radians. It is a plain IValueConverter, so XAML needs an instance rather than
 * inline markup use.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Text;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
	public class RadDmsConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return RadDmsConverter.RADtoFormattedDMS(Conversions.ToDouble(value));
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return RadDmsConverter.FormattedDMStoRAD(Conversions.ToString(value));
		}

		public static string RADtoFormattedDMS(double Rad)
		{
			return RadDmsConverter.SexiToFormatedDMS(RadDmsConverter.RADtoDMS(Rad, 0));
		}

		public static double RADtoDMS(double Radians, int decimalSeconds = 0)
		{
			return RadDmsConverter.DDtoDMS(RadDmsConverter.RADtoDD(Radians));
		}

		public static double RADtoDD(double inputRAD)
		{
			// Standard radian-to-degree scaling by 180/π.
			return inputRAD * 180.0 / 3.1415926535897931;
		}

		public static double DDtoRAD(double inputDD)
		{
			return inputDD / 180.0 * 3.1415926535897931;
		}

		public static double DDtoDMS(double DD)
		{
			int sign = 1;
			if (DD < 0.0)
			{
				sign = -1;
				DD = Math.Abs(DD);
			}
			// The parts are split from the absolute value; the sign is reapplied at the end.
			double degrees = Math.Floor(DD);
			double fraction = DD - degrees;
			double minutes = Math.Floor(fraction * 60.0);
			// Seconds are what is left of the fraction after whole minutes: 12.5125° has fraction
			// 0.5125, 30 minutes, and (0.5125 − 0.5) × 3600 = 45 seconds.
			double seconds = (fraction - minutes / 60.0) * 3600.0;
			// Rounding absorbs floating error such as 59.9999999997, and the carries below turn 60
			// seconds into an extra minute and 60 minutes into an extra degree.
			seconds = Math.Round(seconds, 8);
			if (seconds >= 60.0)
			{
				seconds -= 60.0;
				minutes += 1.0;
			}
			if (minutes >= 60.0)
			{
				minutes -= 60.0;
				degrees += 1.0;
			}
			// A single 360 is subtracted, so 365° becomes 5°.
			if (degrees >= 360.0)
			{
				degrees -= 360.0;
			}
			// Packs the parts: 12°30'45" gives 12 + 0.30 + 0.0045 = 12.3045.
			return (double)sign * (degrees + minutes / 100.0 + seconds / 10000.0);
		}

		public static string SexiToFormatedDMS(double Sexi)
		{
			bool isNegative = false;
			if (Sexi < 0.0)
			{
				isNegative = true;
				Sexi = Math.Abs(Sexi);
			}
			// Four invariant decimals round to whole seconds and fix the places of the two minute
			// and two second digits.
			string text = Sexi.ToString("0.0000", CultureInfo.InvariantCulture);
			// InStr is 1-based, so its result is the 0-based index just after the dot, where the
			// minute digits start: in "12.3045" it is 3, giving "30" then "45".
			int startIndex = Strings.InStr(text, ".", CompareMethod.Text);
			double degrees = Math.Floor(Sexi);
			int minutes = Conversions.ToInteger(text.Substring(startIndex, 2));
			int seconds = Conversions.ToInteger(text.Substring(startIndex + 2, 2));
			// Same carries as in DDtoDMS, applied to the digit fields.
			if (seconds >= 60)
			{
				seconds -= 60;
				minutes++;
			}
			if (minutes >= 60)
			{
				minutes -= 60;
				degrees += 1.0;
			}
			if (degrees >= 360.0)
			{
				degrees -= 360.0;
			}
			string sign = "";
			if (isNegative)
			{
				sign = "-";
			}
			// Produces text such as -12º 05' 07", with minutes and seconds padded to two digits.
			return string.Concat(new string[]
			{
				sign,
				degrees.ToString(),
				"º ",
				Strings.Format(minutes, "00"),
				"' ",
				Strings.Format(seconds, "00"),
				"\""
			});
		}

		public static double FormattedDMStoRAD(string FormattedDMS)
		{
			// The double-quote character removed below is the seconds mark.
			string value = Conversions.ToString('"');
			StringBuilder stringBuilder = new StringBuilder(FormattedDMS);
			stringBuilder.Replace("º", "");
			stringBuilder.Replace("'", "");
			stringBuilder.Replace(value, "");
			// Remaining spaces become dashes, so "-12º 30' 45"" ends as "-12-30-45", whose leading
			// dash FormattedDMS2toRAD reads as the sign.
			stringBuilder.Replace(" ", "-");
			return RadDmsConverter.FormattedDMS2toRAD(stringBuilder.ToString());
		}

		public static double FormattedDMS2toRAD(string FormattedDMS)
		{
			double result;
			// An empty string converts to 0 radians.
			if (Operators.CompareString(FormattedDMS, "", false) == 0)
			{
				result = 0.0;
			}
			else
			{
				double sign = 1.0;
				if (FormattedDMS.StartsWith("-", StringComparison.Ordinal))
				{
					sign = -1.0;
					FormattedDMS = FormattedDMS.Substring(1);
				}
				// "12-30-45" splits into degrees, minutes and seconds; fewer than three parts
				// fails on the array index, and non-numeric parts fail in ToInteger.
				string[] array = FormattedDMS.Split(new char[]
				{
					'-'
				});
				// Repacks the fields as 12 + 30/100 + 45/10000 = 12.3045 before DMStoRAD unpacks
				// them.
				result = RadDmsConverter.DMStoRAD(sign * ((double)Conversions.ToInteger(array[0]) + (double)Conversions.ToInteger(array[1]) / 100.0 + (double)Conversions.ToInteger(array[2]) / 10000.0));
			}
			return result;
		}

		public static double DMStoRAD(double dms)
		{
			return RadDmsConverter.DDtoRAD(RadDmsConverter.DMStoDD(dms));
		}

		public static double DMStoDD(double dms)
		{
			// Twelve invariant decimals keep the minute, second and fractional-second digits at
			// fixed places after the dot.
			string text = Math.Abs(dms).ToString("0.000000000000", CultureInfo.InvariantCulture);
			int startIndex = Strings.InStr(text, ".", CompareMethod.Text);
			// Everything before the dot is degrees; InStr's 1-based result minus one is the dot's
			// 0-based position, so "12.304500000000" gives "12".
			double degrees = Conversion.Val(text.Substring(0, startIndex - 1));
			double minutes = Conversion.Val(text.Substring(startIndex, 2));
			string secondsText = text.Substring(startIndex + 2);
			// A dot is inserted after the two second digits, turning "4500000000" into
			// "45.00000000" so fractional seconds survive.
			secondsText = secondsText.Substring(0, 2) + "." + secondsText.Substring(2);
			double seconds = Conversion.Val(secondsText);
			// Math.Sign restores the sign: 12.3045 gives 12 + 30/60 + 45/3600 = 12.5125 degrees,
			// and 0 gives 0.
			return Math.Sign(dms) * (degrees + minutes / 60.0 + seconds / 3600.0);
		}
	}
}
