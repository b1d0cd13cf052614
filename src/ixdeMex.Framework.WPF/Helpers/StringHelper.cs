using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Helper for dealing with <see cref="string"/>s and their formatting methods.
    /// </summary>
    public sealed class StringHelper
	{

		#region 'Constructors

		/// <summary>
		/// Static access only.
		/// </summary>
		private StringHelper()
		{
		}

		#endregion

		#region 'Methods

		/// <summary>
		/// Unwraps a "{0:...}" token whose format holds only digits, commas and dots. "{0:0.00}"
		/// becomes "0.00", while "{0:N2}" and "{0:#,0}" stay as they are. Null or empty gives null.
		/// </summary>
		public static string CoerceFormatString(string baseValue)
		{
			if (string.IsNullOrEmpty(baseValue))
			{
				return null;
			}
			var pattern = @"\{0:([0-9,.]+)\}";
			var replacementPattern = "$1";
			return Regex.Replace(baseValue, pattern, replacementPattern);
		}

		/// <summary>
		/// Gets the proper string format value.
		/// </summary>
		/// <param name="stringFormat">The string format.</param>
		public static string GetEffectiveStringFormat(string stringFormat)
		{
			// If we cannot find a replacement token, then might be a hard 
			// coded format that we have to guess the replacement token
			if (stringFormat.IndexOf("{") < 0)
			{
				// A bare format such as "N2" becomes "{0:N2}". Any string containing "{" is
				// returned unchanged.
				stringFormat = "{0:" + stringFormat + "}";
			}
			return stringFormat;
		}

		/// <summary>
		/// Retrieves any tokens within the 
		/// passed <paramref name="value"/> 
		/// such as {0}, {1}, {0:C2}... etc.
		/// </summary>
		/// <param name="value">The string to search for tokens in.</param>
		public static string[] GetFormatTokens(string value)
		{
			// A second "{" drops the unfinished token, a "}" with no open token is ignored, and a
			// token still open at the end is lost. "a {0} b {1:C2}" gives "{0}" and "{1:C2}", and
			// "{{0}}" gives "{0}".
			var tokens = new List<string>();
			StringBuilder token = null;
			var loopTo = value.Length - 1;
			for (var i = 0; i <= loopTo; i++)
			{
                var c = value[i];
				if (c == '{')
				{
					token = new StringBuilder(Conversions.ToString(c));
				}
				else if (c == '}' && token != null)
				{
					token.Append(c);
					tokens.Add(Convert.ToString(token));
					token = null;
				}
				else if (token != null)
				{
					token.Append(c);
				}
			}
			return tokens.ToArray();
		}

		/// <summary>
		/// Returns the {x} variable from a given token.
		/// </summary>
		/// <param name="token">The token to retrieve the variable from such as {0:N2}</param>
		public static int GetVarNumberFromToken(string token)
		{
			if (!token.StartsWith("{") && !token.EndsWith("}"))
			{
				throw new System.ArgumentException("Not a valid format token");
			}
			var innerToken = GetInnerToken(token);
			var colMarkLoc = innerToken.IndexOf(':');
			string replacementVarStr;
			if (colMarkLoc >= 1)
			{
				replacementVarStr = innerToken.Substring(0, colMarkLoc);
			}
			else
			{
				replacementVarStr = innerToken;
			}
			// "{1:N2}" gives 1.
			return Conversions.ToInteger(replacementVarStr);
		}

		/// <summary>
		/// Gets the formatter for the value within the token.
		/// </summary>
		/// <param name="token">The token to parse.</param>
		public static string GetFormatterFromToken(string token)
		{
			string retVal;

			if (!token.StartsWith("{") && !token.EndsWith("}"))
			{
				throw new System.ArgumentException("Not a valid format token");
			}

            var innerToken = GetInnerToken(token);
            var colMarkLoc = innerToken.IndexOf(':');
            if (colMarkLoc >= 1)
            {
                // "{0:N2}" gives "N2". Without a colon after the index the result is null.
                retVal = innerToken.Substring(colMarkLoc + 1);
            }
            else
            {
                retVal = null;
            }

			return retVal;
		}

		/// <summary>
		/// Counts '0' and '#' after the first dot, up to the first other character. "{0:#,0.00}"
		/// gives 2, "{0:0.0#%}" gives 2 and "{0:N2}" gives 0. The token must carry a formatter,
		/// since otherwise formatValue is null.
		/// </summary>
		public static int GetDecimalCountFromToken(string token)
		{
			var valueAfterDecimalCount = 0;
			
			var formatValue = GetFormatterFromToken(token);
			var dotLoc = formatValue.IndexOf('.');
			if (dotLoc >= 1)
			{
				var dotValue = formatValue.Substring(dotLoc + 1);
				var loopTo = dotValue.Length - 1;
				for (var i = 0; i <= loopTo; i++)
				{
                    var dotCountChar = dotValue[i];
					if (Operators.CompareString(Conversions.ToString(dotCountChar), "0", false) == 0 || Operators.CompareString(Conversions.ToString(dotCountChar), "#", false) == 0)
					{
						valueAfterDecimalCount = valueAfterDecimalCount + 1;
					}
					else
					{
						return valueAfterDecimalCount;
					}
				}
				return valueAfterDecimalCount;
			}
			return 0;
		}

		public static string GetInnerToken(string token)
		{
			if (!token.StartsWith("{") && !token.EndsWith("}"))
			{
				throw new System.ArgumentException("Not a valid format token");
			}
			// Drops the first and last character, so "{0:N2}" becomes "0:N2".
			return token.Substring(1, token.Length - 2);
		}

		#endregion

	}
}
