/*
 * Shows a generated thumbnail in a WPF Image for the file named by FilePath. A change to FilePath,
 * Generator or ImageSource, or the Image loading, calls RegenerateThumbnail. It reuses ImageSource
 * when that already holds an image, and otherwise asks the Generator for a thumbnail and stores
 * the result in both the Image and ImageSource. The Generator call is cancelled when the Image
 * unloads.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class ThumbnailBehavior : BehaviorBase<Image>
    {
        /// <summary>
        /// Cancellation source for the generation in flight; null when none is running, so
        /// GetCancelSource creates a new one.
        /// </summary>
        private CancellationTokenSource _CancellationSource;

        
        /// <summary>
        /// Every change of FilePath re-runs RegenerateThumbnail, which does nothing until the file
        /// exists and a Generator is set.
        /// </summary>
        private static DependencyProperty _FilePathProperty = DependencyProperty.Register("FilePath", typeof(string), typeof(ThumbnailBehavior), new FrameworkPropertyMetadata((object)null, (PropertyChangedCallback)((d, e) => ((ThumbnailBehavior)d).RegenerateThumbnail())));
        public static DependencyProperty FilePathProperty
        {
            get
            {
                return ThumbnailBehavior._FilePathProperty;
            }
        }
        public string FilePath
        {
            get
            {
                return (string)this.GetValue(ThumbnailBehavior.FilePathProperty);
            }
            set
            {
                this.SetValue(FilePathProperty, (object)value);
            }
        }

        
        private static DependencyProperty _GeneratorProperty = DependencyProperty.Register("Generator", typeof(IThumbnailGenerator), typeof(ThumbnailBehavior), new FrameworkPropertyMetadata((object)null, (PropertyChangedCallback)((d, e) => ((ThumbnailBehavior)d).RegenerateThumbnail())));
        public static DependencyProperty GeneratorProperty
        {
            get
            {
                return ThumbnailBehavior._GeneratorProperty;
            }
        }
        public IThumbnailGenerator Generator
        {
            get
            {
                return (IThumbnailGenerator)this.GetValue(ThumbnailBehavior.GeneratorProperty);
            }
            set
            {
                this.SetValue(ThumbnailBehavior.GeneratorProperty, (object)value);
            }
        }

        
        /// <summary>
        /// Binds two-way by default, so a generated thumbnail flows back to the bound source and is
        /// reused the next time instead of being generated again.
        /// </summary>
        private static DependencyProperty _ImageSourceProperty = DependencyProperty.Register("ImageSource", typeof(object), typeof(ThumbnailBehavior), new FrameworkPropertyMetadata((object)null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (PropertyChangedCallback)((d, e) => ((ThumbnailBehavior)d).RegenerateThumbnail())));
        public static DependencyProperty ImageSourceProperty
        {
            get
            {
                return ThumbnailBehavior._ImageSourceProperty;
            }
        }
        public object ImageSource
        {
            get
            {
                return this.GetValue(ThumbnailBehavior.ImageSourceProperty);
            }
            set
            {
                this.SetValue(ThumbnailBehavior.ImageSourceProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        protected override void OnLoaded()
        {
            this.RegenerateThumbnail();
        }
        protected override void OnUnloaded()
        {
            // Clears the image first, then cancels and disposes any pending generation so its
            // token is signalled before the source is released.
            this.AssociatedObject.Source = (System.Windows.Media.ImageSource)null;
            if (this._CancellationSource != null)
                this._CancellationSource.Cancel();
            if (this._CancellationSource != null)
                this._CancellationSource.Dispose();
            this._CancellationSource = (CancellationTokenSource)null;
        }

        private async void RegenerateThumbnail()
        {
            // Needs an attached Image, a Generator and an existing file; if any is missing, the
            // current Source is left unchanged.
            if (this.AssociatedObject != null && this.Generator != null && (!string.IsNullOrEmpty(this.FilePath) && File.Exists(this.FilePath)))
            {
                Image associatedObject = this.AssociatedObject;
                // A non-ImageSource value in ImageSource (for example a string) becomes null here,
                // which makes the Generator run.
                associatedObject.Source = this.ImageSource as System.Windows.Media.ImageSource;
                if (associatedObject.Source == null)
                {
                    CancellationTokenSource cancellationSource = this.GetCancelSource();
                    // Any failure, including cancellation from OnUnloaded, is swallowed and the
                    // Image keeps a null Source.
                    try
                    {
                        // Width and Height are the explicitly set sizes, which are NaN when not
                        // set, not the rendered size.
                        System.Windows.Media.ImageSource imageSource = await this.Generator.GetThumbnailAsync(this.FilePath, associatedObject.Width, associatedObject.Height, cancellationSource.Token);
                        System.Windows.Media.ImageSource imageSource1 = imageSource;
                        associatedObject.Source = imageSource1;
                        // Setting ImageSource raises its change callback again; that nested call
                        // finds Source already set and does not call the Generator.
                        this.ImageSource = imageSource1;
                    }
                    catch (Exception)
                    {
                    }
                    // Disposes the source once this generation finishes or fails, and clears the
                    // field so the next call creates a new one.
                    cancellationSource.Dispose();
                    this._CancellationSource = (CancellationTokenSource)null;
                }
            }
        }

        /// <summary>
        /// Returns the source already in the field if there is one, so calls made while a
        /// generation is running share one token.
        /// </summary>
        private CancellationTokenSource GetCancelSource()
        {
            if (this._CancellationSource == null)
                this._CancellationSource = new CancellationTokenSource();
            return this._CancellationSource;
        }
    }
}
