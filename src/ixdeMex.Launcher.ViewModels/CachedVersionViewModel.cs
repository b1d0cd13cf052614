/*
 * Wraps one cached version for display. It keeps the version text and folder path from the
 * VersionInfo and, on request, measures the folder's total size. LoadFileSizeAsync sets
 * IsLoadingSize while it runs and clears it afterwards, whether or not the measuring succeeded.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Launcher.Services;
using System;
using System.IO;
using System.Threading.Tasks;

namespace ixdeMex.Launcher.ViewModels
{
    public class CachedVersionViewModel : NotificationObject
    {
        private readonly string _Path;
        private long _Size;
        private bool _IsLoadingSize;
        private bool _FailedLoadingSize;

        public CachedVersionViewModel(VersionInfo model)
        {
            _Path = model.Path;

            Version = model.Version;
        }

        public string Version { get; private set; }

        public long Size
        {
            get { return _Size; }
            private set { SetValue(ref _Size, value); }
        }

        public bool IsLoadingSize
        {
            get { return _IsLoadingSize; }
            private set { SetValue(ref _IsLoadingSize, value); }
        }

        public bool FailedLoadingSize
        {
            get { return _FailedLoadingSize; }
            private set { SetValue(ref _FailedLoadingSize, value); }
        }

        public async Task LoadFileSizeAsync()
        {
            IsLoadingSize = true;

            try
            {
                Size = await new DirectoryInfo(_Path).CalculateDirectorySizeAsync();
            }
            catch (Exception)
            {
                // The exception is swallowed, so Size keeps its previous value, which is zero if
                // it was never loaded. FailedLoadingSize is only ever set to true here.
                FailedLoadingSize = true;
            }

            IsLoadingSize = false;
        }
    }
}
