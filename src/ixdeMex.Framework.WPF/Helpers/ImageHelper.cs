/*
 * Converts between System.Drawing bitmaps and WPF bitmap sources, renders elements to bitmaps, and
 * encodes bitmaps as PNG or JPEG. There are three conversion routes: copying locked pixel memory
 * into a new BitmapSource, going through a GDI handle that the DeleteObject import releases, and
 * writing locked pixels into a WriteableBitmap. The path overload of SaveBitmap only opens the
 * file and passes it to the stream overload, which does the encoding. ImageHelperExtensions wraps
 * these, disposing the source bitmap after conversion and decoding byte arrays into frozen images.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using PixelFormat = System.Windows.Media.PixelFormat;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using Color = System.Windows.Media.Color;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Helpers
{
	/// <summary>
	/// Helper class for resolving images.
	/// </summary>
	public sealed class ImageHelper
	{

		#region 'Fields

		#endregion

		#region 'Constructors

		/// <summary>
		/// Static instance only.
		/// </summary>
		private ImageHelper()
		{
		}

		#endregion

		#region 'Methods

		public static RenderTargetBitmap GetImageFromElement(FrameworkElement el)
		{
			// Actual sizes are rounded to whole pixels at 96 DPI, so an element 100.6 wide gives a
			// 101-pixel bitmap; the checked cast throws OverflowException instead of wrapping when
			// a size exceeds the int range.
			var rtb = checked(new RenderTargetBitmap((int)Math.Round(el.ActualWidth), (int)Math.Round(el.ActualHeight), 96d, 96d, PixelFormats.Default));
			rtb.Render(el);
			return rtb;
		}

		/// <summary>
		/// Saves a bitmap source to disk using the specified image format.
		/// </summary>
		public static void SaveBitmap(BitmapSource source, string filePath, ImageType type = ImageType.Png)
		{
			// File.Create replaces any existing file, and the using block closes it once encoding
			// finishes, even if encoding throws.
			using (var fStream = File.Create(filePath))
			{
				SaveBitmap(source, fStream, type);
			}
		}

		/// <summary>
		/// Saves a bitmap source to the specified stream using the specified image format.
		/// </summary>
		public static void SaveBitmap(BitmapSource source, Stream outputStream, ImageType type = ImageType.Png)
		{
			BitmapEncoder encoder;
			switch (type)
			{
				case ImageType.Jpg:
					encoder = new JpegBitmapEncoder() { QualityLevel = 100 };
					break;
				case ImageType.Png:
					encoder = new PngBitmapEncoder();
					break;
				default:
					// Any value outside the two enum members, such as a cast integer, is rejected
					// here.
					throw new System.NotSupportedException();
			}
			encoder.Frames.Add(BitmapFrame.Create(source));
			encoder.Save(outputStream);
		}

		/// <summary>
		/// Converts a bitmap to a bitmap source.
		/// </summary>
		public static BitmapSource BitmapToBitmapSource(System.Drawing.Bitmap bmp)
		{
			// The buffer is read in the bitmap's own pixel layout and described to WPF as Bgr24
			// with the same stride; its size is stride times height, e.g. 300 bytes per row times
			// 200 rows gives 60000.
			var bmpData = bmp.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
			var bufferSize = checked(bmpData.Stride * bmp.Height);
			var imgSrc = BitmapSource.Create
            (
                bmp.Width,
                bmp.Height,
                bmp.HorizontalResolution,
                bmp.VerticalResolution,
                PixelFormats.Bgr24,
                null,
                bmpData.Scan0,
                bufferSize,
                bmpData.Stride
            );
			// Unlocking comes only after BitmapSource.Create has read from Scan0.
			bmp.UnlockBits(bmpData);
			return imgSrc;
		}

		/// <summary>
		/// Converts a bitmap to a bitmap source.
		/// </summary>
		public static BitmapSource BitmapToBitmapSourceUsingHbitmap(System.Drawing.Bitmap bmp)
		{
			BitmapSource bitmapSource;

			var hBitmap = bmp.GetHbitmap();
			try
			{
				bitmapSource = Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
			}
			finally
			{
				// GetHbitmap allocates a GDI handle that managed code does not free; the finally
				// block releases it even when the conversion throws.
				DeleteObject(hBitmap);
			}
			return bitmapSource;
		}

		/// <summary>
		/// Converts a bitmap to a bitmap source.
		/// </summary>
		public static WriteableBitmap BitmapToBitmapSourceUsingWriteableBitmap(System.Drawing.Bitmap bmp)
		{
			// Locking with Format32bppRgb yields four bytes per pixel to match the Bgr32
			// WriteableBitmap below.
			var bitmapData = bmp.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height),
										  ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppRgb);
			// Despite its name this holds the whole buffer size, stride times height, which
			// WritePixels takes as its buffer length; the argument after it is the real row
			// stride.
			var stride = checked((int)bitmapData.Stride * bmp.Height);
			var writeable = new WriteableBitmap(bmp.Width,
												bmp.Height,
												bmp.HorizontalResolution,
												bmp.VerticalResolution,
												PixelFormats.Bgr32,
												null);
			writeable.WritePixels(new System.Windows.Int32Rect(0, 0, bmp.Width, bmp.Height),
								  bitmapData.Scan0,
								  stride,
								  bitmapData.Stride);
			bmp.UnlockBits(bitmapData);
			return writeable;
		}

		[DllImport("gdi32.dll", EntryPoint = "DeleteObject")]
		internal static extern bool DeleteObject(IntPtr hObject);

		#endregion

		#region 'Other

		public enum ImageType
		{
			Jpg = 0,
			Png = 1
		}
		#endregion

	}

    [StandardModule]
    public sealed class ImageHelperExtensions
    {

        /// <summary>
        /// Converts a <see cref="System.Drawing.Bitmap"/> to a <see cref="BitmapSource"/>.
        /// </summary>
        /// <param name="bmp">The bitmap to convert.</param>
        public static BitmapSource ToBitmapSource(System.Drawing.Bitmap bmp)
        {
            var bitmapSrc = ImageHelper.BitmapToBitmapSource(bmp);
            // The input bitmap is disposed here, so callers must not use it after the call.
            bmp.Dispose();
            return bitmapSrc;
        }

        /// <summary>
        /// Converts a byte array to a bitmap.
        /// </summary>
        public static BitmapImage ToBitmap(byte[] imageData)
        {
            BitmapImage retBitmap;
            // Null or empty input returns null rather than throwing.
            if (imageData == null || imageData.Length == 0)
            {
                retBitmap = null;
            }
            else
            {
                var bmp = new BitmapImage();
                using (var mStream = new MemoryStream(imageData))
                {
                    mStream.Position = 0L;
                    bmp.BeginInit();
                    bmp.CreateOptions = BitmapCreateOptions.PreservePixelFormat;
                    // OnLoad decodes the whole stream during EndInit, which lets the using block
                    // dispose the stream right after.
                    bmp.CacheOption = BitmapCacheOption.OnLoad;
                    bmp.UriSource = null;
                    bmp.StreamSource = mStream;
                    bmp.EndInit();
                }
                // Freezing makes the image read-only and usable from threads other than the one
                // that created it.
                bmp.Freeze();
                retBitmap = bmp;
            }
            return retBitmap;
        }

    }

}
