using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Makes the thumbnail image that ThumbnailBehavior shows for a file.
    /// </summary>
    public interface IThumbnailGenerator
    {
        Task<ImageSource> GetThumbnailAsync(string filePath, double width, double height, CancellationToken cancelToken);
    }
}
