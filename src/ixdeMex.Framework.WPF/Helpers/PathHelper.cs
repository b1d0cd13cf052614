using System;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{
	/// <summary>
	/// Helper class for resolving paths and URIs.
	/// </summary>
	public sealed class PathHelper
	{

		#region 'Constructors

		/// <summary>
		/// Static instance only.
		/// </summary>
		private PathHelper()
		{
		}

		#endregion

		#region 'Methods

		/// <summary>
		/// Removes any character that isn't a valid filename char.
		/// </summary>
		/// <param name="fileName">Name of the file.</param>
		public static string RemoveInvalidFileNameChars(string fileName)
		{
			// Escaping keeps characters such as the backslash from being read as regex syntax
			// inside the character class. "a:b?.txt" becomes "ab.txt".
			var invalidChars = Regex.Escape(new string(Path.GetInvalidFileNameChars()));
			var regexInvalid = new Regex(String.Concat("[", invalidChars, "]"));
			return regexInvalid.Replace(fileName, String.Empty);
		}

		/// <summary>
		/// Makes a pack URI from the given relative URI and assembly.
		/// </summary>
		/// <param name="relativeFile">The relative URI.</param>
		/// <param name="assm">The assembly, if unspecified, uses the assembly of this library.</param>
		public static Uri MakePackUri(string relativeFile, Assembly assm = null)
		{
			if (assm == null) {
				assm = typeof(PathHelper).Assembly;
			}
			var assemblyShortName = assm.ToString().Split(',')[0];
			var uriString = Convert.ToString(Convert.ToString("pack://application:,,,/") + assemblyShortName + ";component/") + relativeFile;
			return new Uri(uriString);
		}

		#endregion

	}
}
