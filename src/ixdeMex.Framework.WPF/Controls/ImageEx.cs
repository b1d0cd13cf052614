/*
 * An Image that reports, through two read-only dependency properties, whether its bitmap source is
 * still downloading and whether it failed to download or decode. Each change of Source moves weak
 * event subscriptions from the old bitmap to the new one and resets both flags. The bitmap's
 * completion and failure events then update the flags, which triggers and bindings can read but
 * only this class can set.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class ImageEx : Image
    {

        /// <summary>
        /// The keys stay private, so only this class can write the values; the public fields are
        /// for reading and binding.
        /// </summary>
        private static DependencyPropertyKey IsDownloadingPropertyKey;
        public static DependencyProperty IsDownloadingProperty;

        private static DependencyPropertyKey IsBrokenPropertyKey;
        public static DependencyProperty IsBrokenProperty;


        static ImageEx()
        {
            IsDownloadingPropertyKey = DependencyProperty.RegisterReadOnly("IsDownloading", typeof(bool), typeof(ImageEx), new FrameworkPropertyMetadata(false));
            IsDownloadingProperty = IsDownloadingPropertyKey.DependencyProperty;

            IsBrokenPropertyKey = DependencyProperty.RegisterReadOnly("IsBroken", typeof(bool), typeof(ImageEx), new FrameworkPropertyMetadata(false));
            IsBrokenProperty = IsBrokenPropertyKey.DependencyProperty;

            // Adds a change callback for this type so every new Source is routed through
            // OnSourceChanged.
            SourceProperty.OverrideMetadata(typeof(ImageEx), new FrameworkPropertyMetadata((o, e) => ((ImageEx)o).OnSourceChanged((ImageSource)e.OldValue, (ImageSource)e.NewValue)));
        }


        public bool IsDownloading
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsDownloadingProperty));
            }
            private set
            {
                SetValue(IsDownloadingPropertyKey, value);
            }
        }

        public bool IsBroken
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsBrokenProperty));
            }
            private set
            {
                SetValue(IsBrokenPropertyKey, value);
            }
        }


        private void OnSourceChanged(ImageSource oldValue, ImageSource newValue)
        {
            var oldBitmap = oldValue as BitmapSource;
            var newBitmap = newValue as BitmapSource;

            if (oldBitmap != null)
            {
                // Removing handlers from the previous bitmap stops a late event from it changing
                // the flags for the current source.
                WeakEventManager<BitmapSource, EventArgs>.RemoveHandler(oldBitmap, "DownloadCompleted", OnSourceDownloaded);
                WeakEventManager<BitmapSource, ExceptionEventArgs>.RemoveHandler(oldBitmap, "DownloadFailed", OnSourceFailed);
                WeakEventManager<BitmapSource, ExceptionEventArgs>.RemoveHandler(oldBitmap, "DecodeFailed", OnSourceFailed);
            }

            // Both flags reset first, so a source that is not a bitmap still downloading leaves
            // them false.
            IsDownloading = false;
            IsBroken = false;

            if (newBitmap != null && newBitmap.IsDownloading)
            {
                // WeakEventManager holds only a weak reference to this control, so a long-lived
                // bitmap does not keep the control alive.
                WeakEventManager<BitmapSource, EventArgs>.AddHandler(newBitmap, "DownloadCompleted", OnSourceDownloaded);
                WeakEventManager<BitmapSource, ExceptionEventArgs>.AddHandler(newBitmap, "DownloadFailed", OnSourceFailed);
                WeakEventManager<BitmapSource, ExceptionEventArgs>.AddHandler(newBitmap, "DecodeFailed", OnSourceFailed);

                IsDownloading = newBitmap.IsDownloading;
            }
        }

        private void OnSourceDownloaded(object sender, EventArgs e)
        {
            IsDownloading = false;

        }

        /// <summary>
        /// Both DownloadFailed and DecodeFailed end here: the image counts as broken and no longer
        /// downloading.
        /// </summary>
        private void OnSourceFailed(object sender, ExceptionEventArgs e)
        {
            IsDownloading = false;
            IsBroken = true;
        }
    }
}
