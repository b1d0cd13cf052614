using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Text;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts radians to display text such as 12º 30' 05" and back again. The intermediate packed
	/// DMS double holds degrees, then minutes in two decimal places, then seconds in the next two;
	/// 12.3005 means 12º 30' 05".
	/// </summary>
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
			return inputRAD * 180.0 / 3.1415926535897931;
		}

		public static double DDtoRAD(double inputDD)
		{
			return inputDD / 180.0 * 3.1415926535897931;
		}

		/// <summary>
		/// Splits decimal degrees into the packed form; 12.5014 gives 12.3005 (12º 30' 05.04"),
		/// keeping the sign from the input.
		/// </summary>
		public static double DDtoDMS(double DD)
		{
			int num = 1;
			if (DD < 0.0)
			{
				num = -1;
				DD = Math.Abs(DD);
			}
			double num2 = Math.Floor(DD);
			double num3 = DD - num2;
			double num4 = Math.Floor(num3 * 60.0);
			double num5 = (num3 - num4 / 60.0) * 3600.0;
			// Rounding absorbs floating error so that, for example, 59.9999999 seconds carries
			// into the next minute.
			num5 = Math.Round(num5, 8);
			if (num5 >= 60.0)
			{
				num5 -= 60.0;
				num4 += 1.0;
			}
			if (num4 >= 60.0)
			{
				num4 -= 60.0;
				num2 += 1.0;
			}
			// Wraps a full circle only once; inputs of 720 degrees or more stay above 360.
			if (num2 >= 360.0)
			{
				num2 -= 360.0;
			}
			return (double)num * (num2 + num4 / 100.0 + num5 / 10000.0);
		}

		/// <summary>
		/// Reads minutes and seconds from the first four fractional digits after formatting to four
		/// places, so fractional seconds are rounded away.
		/// </summary>
		public static string SexiToFormatedDMS(double Sexi)
		{
			bool flag = false;
			if (Sexi < 0.0)
			{
				flag = true;
				Sexi = Math.Abs(Sexi);
			}
			string text = Sexi.ToString("0.0000", CultureInfo.InvariantCulture);
			int startIndex = Strings.InStr(text, ".", CompareMethod.Text);
			double num = Math.Floor(Sexi);
			int num2 = Conversions.ToInteger(text.Substring(startIndex, 2));
			int num3 = Conversions.ToInteger(text.Substring(startIndex + 2, 2));
			if (num3 >= 60)
			{
				num3 -= 60;
				num2++;
			}
			if (num2 >= 60)
			{
				num2 -= 60;
				num += 1.0;
			}
			if (num >= 360.0)
			{
				num -= 360.0;
			}
			string text2 = "";
			if (flag)
			{
				text2 = "-";
			}
			return string.Concat(new string[]
			{
				text2,
				num.ToString(),
				"º ",
				Strings.Format(num2, "00"),
				"' ",
				Strings.Format(num3, "00"),
				"\""
			});
		}

		public static double FormattedDMStoRAD(string FormattedDMS)
		{
			// Strips the degree, minute and second marks and turns spaces into dashes, so 12º 30'
			// 05" becomes 12-30-05 for the split.
			string value = Conversions.ToString('"');
			StringBuilder stringBuilder = new StringBuilder(FormattedDMS);
			stringBuilder.Replace("º", "");
			stringBuilder.Replace("'", "");
			stringBuilder.Replace(value, "");
			stringBuilder.Replace(" ", "-");
			return RadDmsConverter.FormattedDMS2toRAD(stringBuilder.ToString());
		}

		public static double FormattedDMS2toRAD(string FormattedDMS)
		{
			double result;
			// An empty string gives 0; fewer than three parts, or parts that are not integers,
			// throw.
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
				string[] array = FormattedDMS.Split(new char[]
				{
					'-'
				});
				result = RadDmsConverter.DMStoRAD(sign * ((double)Conversions.ToInteger(array[0]) + (double)Conversions.ToInteger(array[1]) / 100.0 + (double)Conversions.ToInteger(array[2]) / 10000.0));
			}
			return result;
		}

		public static double DMStoRAD(double dms)
		{
			return RadDmsConverter.DDtoRAD(RadDmsConverter.DMStoDD(dms));
		}

		/// <summary>
		/// Unpacks by text so the float representation cannot spoil the digits: 12.3005 becomes 12
		/// + 30/60 + 5.00/3600.
		/// </summary>
		public static double DMStoDD(double dms)
		{
			string text = Math.Abs(dms).ToString("0.000000000000", CultureInfo.InvariantCulture);
			int startIndex = Strings.InStr(text, ".", CompareMethod.Text);
			double num = Conversion.Val(text.Substring(0, startIndex - 1));
			double num2 = Conversion.Val(text.Substring(startIndex, 2));
			string text2 = text.Substring(startIndex + 2);
			text2 = text2.Substring(0, 2) + "." + text2.Substring(2);
			double num3 = Conversion.Val(text2);
			return Math.Sign(dms) * (num + num2 / 60.0 + num3 / 3600.0);
		}
	}
}
