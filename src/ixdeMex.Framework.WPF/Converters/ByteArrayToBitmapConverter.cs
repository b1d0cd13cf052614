/*
 * Decodes image bytes into a frozen BitmapImage, giving null for a null, empty or non-byte-array
 * value and for data that fails to decode.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.IO;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Converters
{
	public class ByteArrayToBitmapConverter : MarkupExtensionConverter<ByteArrayToBitmapConverter>
	{
		public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			object result;
			byte[] array = value as byte[];
			if (array != null && array.Length > 0)
			{
				try
				{
					BitmapImage bitmapImage = new BitmapImage();
					MemoryStream memoryStream = new MemoryStream(array);
					try
					{
						memoryStream.Position = 0L;
						bitmapImage.BeginInit();
						bitmapImage.CreateOptions = BitmapCreateOptions.PreservePixelFormat;
						// OnLoad reads the whole stream during EndInit, which is why the stream
						// can be disposed right after without losing the image.
						bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
						bitmapImage.UriSource = null;
						bitmapImage.StreamSource = memoryStream;
						bitmapImage.EndInit();
					}
					finally
					{
						if (memoryStream != null)
						{
							((IDisposable)memoryStream).Dispose();
						}
					}
					// Freezing makes the bitmap read-only so it can be shared, including across
					// threads.
					bitmapImage.Freeze();
					result = bitmapImage;
					return result;
				}
				catch (Exception ex)
				{
					// The decoding error is recorded and cleared in the Visual Basic error state
					// and then dropped, so control falls through to the null result.
					ProjectData.SetProjectError(ex);
					Exception ex2 = ex;
					ProjectData.ClearProjectError();
				}
			}
			result = null;
			return result;
		}
	}
}
