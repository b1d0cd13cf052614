/*
 * Loads an image from a string path or Uri into a frozen BitmapImage, optionally decoding it
 * smaller via the Width and Height properties. Zero, the default, leaves that dimension at the
 * image's own size; inputs of other types give null.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media.Imaging;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ThumbnailConverter : IValueConverter
	{
		private int _Width;

		private int _Height;

		public int Width
		{
			get
			{
				return this._Width;
			}
			set
			{
				this._Width = value;
			}
		}

		public int Height
		{
			get
			{
				return this._Height;
			}
			set
			{
				this._Height = value;
			}
		}

		public ThumbnailConverter()
		{
			this.Width = 0;
			this.Height = 0;
		}

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			Uri uri = null;
			if (value is string)
			{
				// RelativeOrAbsolute accepts both absolute and relative strings; a malformed
				// string throws here.
				uri = new Uri(Conversions.ToString(value), UriKind.RelativeOrAbsolute);
			}
			else if (value is Uri)
			{
				uri = (Uri)value;
			}
			if (uri != null)
			{
				BitmapImage bitmapImage = new BitmapImage();
				bitmapImage.BeginInit();
				// Setting only one decode dimension lets WPF keep the aspect ratio; setting both
				// can distort the image.
				if (this.Width > 0)
				{
					bitmapImage.DecodePixelWidth = this.Width;
				}
				if (this.Height > 0)
				{
					bitmapImage.DecodePixelHeight = this.Height;
				}
				// OnLoad reads the whole image during EndInit, and Freeze then makes the bitmap
				// read-only and shareable across threads.
				bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
				bitmapImage.UriSource = uri;
				bitmapImage.EndInit();
				bitmapImage.Freeze();
				result = bitmapImage;
			}
			else
			{
				result = null;
			}
			return result;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
