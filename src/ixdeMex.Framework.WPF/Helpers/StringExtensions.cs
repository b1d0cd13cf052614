/*
 * Parses a color string such as "#FF0000" into a WPF Color, returning null for a null or empty
 * string.
 */
using System.Windows.Media;

using ixdeMex.Framework.Core;
using ixdeMex.Framework.Core.Utilities;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{
	[StandardModule]
	public sealed class StringExtensions
	{

		public static Color? ToColor(string hex)
		{
            if (string.IsNullOrEmpty(hex))
            {
				return null;
            }
            else
            {
				// Unrecognized strings throw from ColorConverter rather than yielding null.
				var c = (Color)ColorConverter.ConvertFromString(hex);
				return c;
			}
		}

	}

}
