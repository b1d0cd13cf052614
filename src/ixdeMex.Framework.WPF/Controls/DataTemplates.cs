/*
 * Provides one shared, sealed, empty DataTemplate, created on the first read of Empty and reused
 * afterwards.
 */
using System.Windows;
namespace ixdeMex.Framework.WPF.Controls
{
	public sealed class DataTemplates
	{
		private static DataTemplate __Empty;

		private static DataTemplate _Empty
		{
			get
			{
				return __Empty;
			}

			set
			{
				__Empty = value;
			}
		}

		public static DataTemplate Empty
		{
			get
			{
				if (_Empty is null)
				{
					_Empty = new System.Windows.DataTemplate();
					// Sealing makes the shared template read-only.
					_Empty.Seal();
				}

				return _Empty;
			}
		}
	}
}
