/*
 * Shows an image decoded from the raw bytes in DataBytes, rotated according to Rotation. A change
 * to either property rebuilds Source only once the control is loaded, and the Loaded handler does
 * the first build, so values set earlier take effect at that point. Missing, empty or undecodable
 * data leaves Source null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;


namespace ixdeMex.Framework.WPF.Controls
{
    public class ImageBytes : Image
    {
        /// <summary>
        /// Using a DependencyProperty as the backing store for DataBytes.  This enables animation, styling, binding, etc...
        /// </summary>
        public static DependencyProperty DataBytesProperty
        { get { return _DataBytesProperty; } }

        /// <summary>
        /// The property is typed as a byte sequence, but UpdateBitmap only uses values that are
        /// actually byte arrays; any other sequence shows no image.
        /// </summary>
        private static DependencyProperty _DataBytesProperty = DependencyProperty.Register("DataBytes", typeof(IEnumerable<byte>), typeof(ImageBytes), new FrameworkPropertyMetadata((IEnumerable<byte>)null, (d, e) => ((ImageBytes)d).OnDataBytesChanged((IEnumerable<byte>)e.OldValue, (IEnumerable<byte>)e.NewValue)));

        public IEnumerable<byte> DataBytes
        {
            get
            {
                return (IEnumerable<byte>)GetValue(DataBytesProperty);
            }

            set
            {
                SetValue(DataBytesProperty, value);
            }
        }

        private void OnDataBytesChanged(IEnumerable<byte> oldValue, IEnumerable<byte> newValue)
        {
            // Before loading, the new value waits for OnLoaded to pick it up.
            if (IsLoaded)
            {
                UpdateBitmap();
            }
        }

        /// <summary>
        /// Using a DependencyProperty as the backing store for Rotation.  This enables animation, styling, binding, etc...
        /// </summary>
        public static DependencyProperty RotationProperty
        { get { return _RotationProperty; } }

        private static DependencyProperty _RotationProperty = DependencyProperty.Register("Rotation", typeof(double), typeof(ImageBytes), new FrameworkPropertyMetadata(0.0, (d, e) => ((ImageBytes)d).OnRotationChanged((double)e.OldValue, (double)e.NewValue)));

        public double Rotation
        {
            get
            {
                return (double)GetValue(RotationProperty);
            }

            set
            {
                SetValue(RotationProperty, value);
            }
        }

        private void OnRotationChanged(double oldValue, double newValue)
        {
            if (IsLoaded)
            {
                UpdateBitmap();
            }
        }


        public ImageBytes()
        {
            Loaded += OnLoaded;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            UpdateBitmap();
        }

        private void UpdateBitmap()
        {
            // The as-cast gives null for non-array sequences, which CreateBitmapImage treats like
            // empty data.
            byte[] data = DataBytes as byte[];
            var rotation = GetRotation(Rotation);
            Source = CreateBitmapImage(data, rotation);
        }

        /// <summary>
        /// Uses only its arguments, not instance state. It returns null for null or empty bytes and
        /// when decoding throws, because the exception is swallowed.
        /// </summary>
        public BitmapImage CreateBitmapImage(byte[] bytes, System.Windows.Media.Imaging.Rotation rotation)
        {
            if (bytes != null && bytes.Length > 0)
            {
                try
                {
                    var bitmap = new BitmapImage();
                    using (var stream = new MemoryStream(bytes))
                    {
                        stream.Position = 0L;
                        bitmap.BeginInit();
                        bitmap.CreateOptions = BitmapCreateOptions.PreservePixelFormat;
                        // OnLoad decodes the whole stream during EndInit, which is what allows the
                        // stream to be disposed when the using block ends.
                        bitmap.CacheOption = BitmapCacheOption.OnLoad;
                        bitmap.UriSource = null;
                        bitmap.StreamSource = stream;
                        bitmap.Rotation = rotation;
                        bitmap.EndInit();
                    }

                    // Freezing makes the bitmap immutable and usable from other threads.
                    bitmap.Freeze();
                    return bitmap;
                }
                catch (Exception)
                {
                }
            }

            return null;
        }

        /// <summary>
        /// Only exactly 90, 180 and 270 are recognised, and 90 and 270 are swapped: a Rotation of
        /// 90 yields Rotate270. Any other value, such as 45, 360 or -90, gives Rotate0.
        /// </summary>
        private System.Windows.Media.Imaging.Rotation GetRotation(double value)
        {
            switch (value)
            {
                case 90:
                    {
                        return System.Windows.Media.Imaging.Rotation.Rotate270;
                    }

                case 180:
                    {
                        return System.Windows.Media.Imaging.Rotation.Rotate180;
                    }

                case 270:
                    {
                        return System.Windows.Media.Imaging.Rotation.Rotate90;
                    }

                default:
                    {
                        return System.Windows.Media.Imaging.Rotation.Rotate0;
                    }
            }
        }
    }
}
