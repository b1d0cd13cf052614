/*
 * Turns a nesting depth into a left-only margin of depth × IndentSize, with IndentSize defaulting
 * to 10, so depth 3 gives Thickness(30, 0, 0, 0). As a plain IValueConverter, each instance keeps
 * its own IndentSize.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
	public class TreeViewItemIndentConverter : IValueConverter
	{
		private double _IndentSize;

		public double IndentSize
		{
			get
			{
				return this._IndentSize;
			}
			set
			{
				this._IndentSize = value;
			}
		}

		public TreeViewItemIndentConverter()
		{
			this.IndentSize = 10.0;
		}

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			return new Thickness(Conversions.ToDouble(value) * this.IndentSize, 0.0, 0.0, 0.0);
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
