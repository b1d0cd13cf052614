/*
 * Loads downscaled images from file paths through a bounded first-in, first-out queue. Each
 * request becomes a ThumbnailTask, and ProcessTasks starts one task only while fewer than
 * MaxConcurrency are running. A finished task frees its slot and calls ProcessTasks again to pull
 * the next request. The caller receives the task's TaskCompletionSource Task. It completes with
 * the frozen image, with null when the token was cancelled before or after decoding, or with the
 * exception raised while loading.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media.Imaging;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class ThumbnailGenerator : IThumbnailGenerator
    {
        /// <summary>
        /// Number of tasks started by ProcessTasks that have not yet finished.
        /// </summary>
        private int _ExecutingCount;

        private readonly Queue<ThumbnailTask> _Tasks;

        public ThumbnailGenerator()
            : base()
        {
            _Tasks = new Queue<ThumbnailTask>();
            MaxConcurrency = 4;
        }




        private int _MaxConcurrency;
        /// <summary>
        /// 最大並列処理数
        /// </summary>
        public int MaxConcurrency
        {
            get
            {
                return _MaxConcurrency;
            }
            set
            {
                // No range check is made. A value of 0 or below stops new tasks from starting and
                // leaves queued requests waiting, and lowering the value does not stop tasks
                // already running.
                _MaxConcurrency = value;
            }
        }

        /// <summary>
        /// ファイルパスからサムネイルを取得
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public Task<System.Windows.Media.ImageSource> GetThumbnailAsync(string filePath, double width, double height, CancellationToken cancelToken)
        {
            var task = new ThumbnailTask(filePath, width, height, cancelToken);
            _Tasks.Enqueue(task);

            // Called for each request so that a free slot picks up work at once. If every slot is
            // busy, the request waits until a running task finishes.
            ProcessTasks();

            return task.Complete.Task;
        }

        /// <summary>
        /// As an async void method it runs synchronously up to the first await. The counter is
        /// therefore raised before GetThumbnailAsync returns, and each completion starts at most
        /// one queued task.
        /// </summary>
        private async void ProcessTasks()
        {
            if (_ExecutingCount < MaxConcurrency && _Tasks.Count > 0)
            {
                _ExecutingCount += 1;
                var task = _Tasks.Dequeue();
                try
                {
                    // A failure in CreateBitmapImage is caught here and passed on to the caller
                    // through the returned Task.
                    await task.ProcessAsync();
                }
                catch (Exception ex)
                {
                    task.Complete.TrySetException(ex);
                }
                // The slot is freed before the recursive call so that the next check can pass the
                // limit.
                _ExecutingCount -= 1;
                ProcessTasks();
            }
        }

        /// <summary>
        /// サムネイル処理タスク
        /// </summary>
        private class ThumbnailTask
        {
            public ThumbnailTask(string filePath, double width, double height, CancellationToken cancelToken)
              : base()
            {
                _FilePath = filePath;
                _Width = width;
                _Height = height;
                _CancelToken = cancelToken;
            }


            private readonly string _FilePath;
            private readonly double _Height;
            private readonly double _Width;
            private readonly CancellationToken _CancelToken;
            /// <summary>
            /// 完了イベント用
            /// </summary>
            private TaskCompletionSource<System.Windows.Media.ImageSource> _Complete = new TaskCompletionSource<System.Windows.Media.ImageSource>();
            public TaskCompletionSource<System.Windows.Media.ImageSource> Complete
            {
                get
                {
                    return _Complete;
                }
            }

            /// <summary>
            /// 処理開始
            /// </summary>
            public async Task ProcessAsync()
            {
                // A request cancelled while it was queued completes with null without opening the
                // file.
                if (_CancelToken.IsCancellationRequested)
                {
                    _Complete.SetResult(null);
                    return;
                }
                else
                {
                    // Decoding runs on a thread-pool thread. The image is frozen there, which lets
                    // the UI thread use it.
                    var image = (BitmapImage)await Task.Run(() => CreateBitmapImage(_FilePath, _Width, _Height));
                    // The token is not passed into the decode. It is checked again afterwards, so
                    // a late cancellation still yields null and the decoded image is dropped.
                    if (_CancelToken.IsCancellationRequested)
                    {
                        _Complete.SetResult(null);
                    }
                    else
                    {
                        _Complete.SetResult(image);
                    }
                }
            }

            /// <summary>
            /// ファイル名からサムネイルのImageSourceを作成		
            /// </summary>
            /// <param name="filePath"></param>
            /// <param name="width"></param>
            /// <param name="height"></param>
            /// <returns></returns>
            private BitmapImage CreateBitmapImage(string filePath, double width, double height)
            {
                var image = new BitmapImage();

                image.BeginInit();
                // A width of 120.5 rounds to 120 (even); values beyond the int range throw
                // OverflowException instead of wrapping. An unset (NaN) size stays 0, which
                // decodes that side at its natural or aspect-kept size.
                image.DecodePixelWidth = double.IsNaN(width) ? 0 : checked((int)Math.Round(width));
                image.DecodePixelHeight = double.IsNaN(height) ? 0 : checked((int)Math.Round(height));
                // A relative path makes new Uri throw UriFormatException, which reaches the caller
                // through the returned Task.
                image.UriSource = new Uri(filePath);
                // OnLoad reads the whole file during EndInit, so the file is not held open
                // afterwards and the image can be frozen.
                image.CacheOption = BitmapCacheOption.OnLoad;
                image.EndInit();
                image.Freeze();
                return image;
            }

        }
    }
}
