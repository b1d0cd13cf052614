using ixdeMex.Framework.Core.Utilities;
using System.IO;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Interactivity;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Exports the target element as a PNG image.
    /// </summary>
    public class ExportImageAction : ExportActionBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ExportImageAction"/> class.
        /// </summary>
        public ExportImageAction()
        {

        }

        /// <summary>
        /// Gets the dialog filter.
        /// </summary>
        /// <returns>filter string</returns>
        protected override string GetFilter()
        {
            // The dialog filter is a description, a pipe, then a pattern. Only PNG is offered.
            return "Image File (*.png)|*.png";
        }

        /// <summary>
        /// Saves to a file async.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        protected override Task SaveAsync(string fileName)
        {
            // The bitmap is rendered on the calling thread at the element's own size. Only
            // encoding and writing run in the background.
            BitmapSource bitmap = GetBitmap(Target, Target.ActualWidth, Target.ActualHeight);
            return SaveFileAsync(fileName, bitmap);
        }

        /// <summary>
        /// Saves the file async.
        /// </summary>
        /// <param name="fileName">Name of the file.</param>
        /// <param name="bitmap">The bitmap.</param>
        private Task SaveFileAsync(string fileName, BitmapSource bitmap)
        {
            return Task.Run(() =>
            {
                // FileMode.Create overwrites an existing file of the same name.
                using (FileStream filestream = new FileStream(fileName, FileMode.Create))
                {
                    var encoder = new PngBitmapEncoder();
                    {
                        encoder.Frames.Add(BitmapFrame.Create(bitmap));
                        encoder.Save(filestream);
                    }
                }
            });
        }
    }
}
