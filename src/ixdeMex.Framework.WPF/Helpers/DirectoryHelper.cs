/*
 * Empties a directory by deleting its files and then each subdirectory recursively, leaving the
 * directory itself in place.
 */
using System.IO;

namespace ixdeMex.Framework.WPF.Helpers
{
    public sealed class DirectoryHelper
    {
        private DirectoryHelper()
        {
        }

        public static void DeleteDirectoryContents( string directoryPath, bool suppressExceptions = false )
        {
            // In this mode each file or subdirectory delete is wrapped on its own, so one failure
            // does not stop the rest. Listing the directory with GetFiles or GetDirectories is not
            // wrapped and can still throw, for example when the path does not exist.
            if ( suppressExceptions )
            {
                // Delete files and subdirectories without reported errors
                var directory = new DirectoryInfo( directoryPath );
                FileInfo[] files = directory.GetFiles();
                foreach ( var file in files )
                {
                    try
                    {
                        file.Delete();
                    }
                    catch ( System.Exception ex )
                    {
                    }
                }

                DirectoryInfo[] dirs = directory.GetDirectories();
                foreach ( DirectoryInfo dir in dirs )
                {
                    try
                    {
                        dir.Delete( true );
                    }
                    catch ( System.Exception ex )
                    {
                    }
                }
            }
            else
            {
                // Delete files and subdirectories with reported errors
                var directory = new DirectoryInfo( directoryPath );
                // Here the first failing delete throws and stops the loop, leaving later items in
                // place.
                foreach ( FileInfo file in directory.GetFiles() )
                {
                    file.Delete();
                }
                foreach ( DirectoryInfo dir in directory.GetDirectories() )
                {
                    dir.Delete( true );
                }
            }
        }
    }
}
