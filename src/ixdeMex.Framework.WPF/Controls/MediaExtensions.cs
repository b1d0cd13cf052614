using System.Windows;
using System.Windows.Media;
using ixdeMex.Framework.Core.Media;
namespace ixdeMex.Framework.WPF.Controls
{
	public static class MediaExtensions
	{
		// Convert ixdeMex.Framework ArgbColor to the Windows Color class
		public static Color ToWindowsColor(this ArgbColor? target)
		{
			// A null colour maps to transparent.
			Color ToWindowsColorRet = default;
			if (target is null)
				ToWindowsColorRet = Colors.Transparent;
			else
				ToWindowsColorRet = ToWindowsColor((ArgbColor)target);
			return ToWindowsColorRet;
		}

		public static Color ToWindowsColor(this ArgbColor target)
		{
			// Channels copy one-to-one in alpha, red, green, blue order.
			return Color.FromArgb(target.A, target.R, target.G, target.B);
		}

		// Convert Windows Color object to our ArgbColor
		public static ArgbColor ToArgbColor(this Color target)
		{
			return new ArgbColor(target.A, target.R, target.G, target.B);
		}

		// Freezes the object and returns it
		public static T Frozen<T>(this T source) where T : Freezable
		{
			source.Freeze();
			return source;
		}
	}
}
