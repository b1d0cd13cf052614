using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reactive;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interactivity;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.Core.Utilities;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// A drag drop helper that manages drag and drop events.
    /// </summary>
    public class DropFileCommandAction : TriggerAction<FrameworkElement>, ICanDrop
    {
        /// <summary>
        /// The allowed extensions
        /// </summary>
        private readonly List<string> _AllowedExtensions;

        /// <summary>
        /// Dependency property for the command.
        /// </summary>
        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(DropFileCommandAction), new PropertyMetadata(null, new PropertyChangedCallback((d, e) => ((DropFileCommandAction)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue))));

        /// <summary>
        /// Dependency property for the command parameter.
        /// </summary>
        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.Register("CommandParameter", typeof(object), typeof(DropFileCommandAction), new PropertyMetadata(null));

        /// <summary>
        /// Dependency property for the allowed extensions.
        /// </summary>
        public static readonly DependencyProperty AllowedExtensionsProperty =
            DependencyProperty.Register("AllowedExtensions", typeof(IEnumerable<string>), typeof(DropFileCommandAction), new PropertyMetadata(null, new PropertyChangedCallback((d, e) => ((DropFileCommandAction)d).AllowedExtensionsUpdated((IEnumerable<string>)e.OldValue, (IEnumerable<string>)e.NewValue))));

        /// <summary>
        /// Dependency property for the name of the dropped file.
        /// </summary>
        public static readonly DependencyProperty FileNameProperty =
            DependencyProperty.Register("FileName", typeof(string), typeof(DropFileCommandAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Dependency property for the names of the dropped files.
        /// </summary>
        public static readonly DependencyProperty FileNamesProperty =
            DependencyProperty.Register("FileNames", typeof(IEnumerable<string>), typeof(DropFileCommandAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// Dependency property indicating whether directories may be dropped.
        /// </summary>
        public static readonly DependencyProperty AllowDirectoriesProperty =
            DependencyProperty.Register("AllowDirectories", typeof(bool), typeof(DropFileCommandAction), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Initializes a new instance of the <see cref="DropFileCommandAction" /> class.
        /// </summary>
        public DropFileCommandAction()
        {
            // Holds the normalized extensions. An empty list means every file is accepted.
            _AllowedExtensions = new List<string>();
        }

        /// <summary>
        /// Gets or sets the command.
        /// </summary>
        /// <value>
        /// The command.
        /// </value>
        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        /// <summary>
        /// Called when [command changed].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnCommandChanged(ICommand oldValue, ICommand newValue)
        {

        }

        /// <summary>
        /// Gets or sets the command parameter.
        /// </summary>
        /// <value>
        /// The command parameter.
        /// </value>
        public object CommandParameter
        {
            get => GetValue(CommandParameterProperty);
            set => SetValue(CommandParameterProperty, RuntimeHelpers.GetObjectValue(value));
        }

        /// <summary>
        /// Gets or sets the allowed extensions.
        /// </summary>
        /// <value>
        /// The allowed extensions.
        /// </value>
        public IEnumerable<string> AllowedExtensions
        {
            get => (IEnumerable<string>)GetValue(AllowedExtensionsProperty);
            set => SetValue(AllowedExtensionsProperty, value);
        }

        /// <summary>
        /// Alloweds the extensions updated.
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        private void AllowedExtensionsUpdated(IEnumerable<string> oldValue, IEnumerable<string> newValue)
        {
            // The list is rebuilt only when the property value is replaced. Items added later to
            // the same collection are not seen here.
            _AllowedExtensions.Clear();

            if (newValue != null)
            {
                // Entries are trimmed and lowercased, and blank ones are dropped, so " .PNG " is
                // stored as ".png". Entries must include the leading dot to match
                // Path.GetExtension.
                IEnumerable<string> ext = newValue.Select(x => x?.Trim()?.ToLower()).Where(x => !string.IsNullOrWhiteSpace(x));
                _AllowedExtensions.AddRange(ext);
            }
        }

        /// <summary>
        /// Gets or sets the name of the file.
        /// </summary>
        /// <value>
        /// The name of the file.
        /// </value>
        public string FileName
        {
            get => Conversions.ToString(GetValue(FileNameProperty));
            set => SetValue(FileNameProperty, value);
        }

        /// <summary>
        /// Gets or sets the names of the files.
        /// </summary>
        public IEnumerable<string> FileNames
        {
            get => (IEnumerable<string>)GetValue(FileNamesProperty);
            set => SetValue(FileNamesProperty, value);
        }

        /// <summary>
        /// Gets or sets a value indicating whether directories may be dropped.
        /// </summary>
        public bool AllowDirectories
        {
            get => (bool)GetValue(AllowDirectoriesProperty);
            set => SetValue(AllowDirectoriesProperty, value);
        }

        /// <summary>
        /// Determines whether this instance can drop the specified data.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        public bool CanDrop(IDataObject data)
        {
            if (!data.GetDataPresent(DataFormats.FileDrop))
            {
                return false;
            }
            else
            {
                string[] paths = (string[])data.GetData(DataFormats.FileDrop);

                // With AllowDirectories set, a single directory among the paths accepts the whole
                // drop, whatever the extensions of the other paths.
                if (AllowDirectories && HasDirectory(paths))
                {
                    return true;
                }

                // Only one path needs a matching extension. Paths that do not match are removed
                // later, when the list is filtered.
                return _AllowedExtensions.Count == 0 || paths.Any(x => HasValidExtension(x));
            }
        }

        /// <summary>
        /// Executes the command for the dropped files.
        /// </summary>
        /// <param name="parameter">The dropped data.</param>
        protected override void Invoke(object parameter)
        {
            if (parameter is IDataObject data)
            {
                if (CanDrop(data))
                {
                    // The command receives CommandParameter, not the paths. A bound view model
                    // reads the paths from FileName and FileNames, which are set only for the
                    // command's run and then reset to null.
                    var paths = (string[])data.GetData(DataFormats.FileDrop);
                    var filtered_paths = GetFilteredFilePaths(paths);
                    // FileName is null when filtering leaves no path.
                    FileName = filtered_paths.FirstOrDefault();
                    FileNames = filtered_paths;

                    if (Command != null && Command.CanExecute(RuntimeHelpers.GetObjectValue(CommandParameter)))
                    {
                        Command.Execute(RuntimeHelpers.GetObjectValue(CommandParameter));
                    }

                    FileName = null;
                    FileNames = null;
                }
            }
        }

        /// <summary>
        /// Gets the filtered file paths.
        /// </summary>
        /// <param name="paths">The paths.</param>
        /// <returns></returns>
        private List<string> GetFilteredFilePaths(IEnumerable<string> paths)
        {
            var filtered_paths = new List<string>();

            foreach (var path in paths)
            {
                // File.GetAttributes throws for a path that no longer exists, so one missing path
                // stops the whole drop.
                FileAttributes attrs = File.GetAttributes(path);

                // Without AllowDirectories, a directory falls through to the extension test. With
                // no extensions configured, it is still kept.
                if (attrs.HasFlag(FileAttributes.Directory) && AllowDirectories)
                {
                    filtered_paths.Add(path);
                    continue;
                }

                if (_AllowedExtensions.Count == 0 || HasValidExtension(path))
                {
                    filtered_paths.Add(path);
                    continue;
                }
            }

            return filtered_paths;
        }

        /// <summary>
        /// Determines whether [has directory] [the specified paths].
        /// </summary>
        /// <param name="paths">The paths.</param>
        /// <returns>
        /// <c>true</c> if [has directory] [the specified paths]; otherwise, <c>false</c>.
        /// </returns>
        private bool HasDirectory(IEnumerable<string> paths)
        {
            // Any stops at the first directory, so the attributes of later paths are not read.
            var paths_attributes = paths.Select(x => File.GetAttributes(x));
            return paths_attributes.Where(x => x.HasFlag(FileAttributes.Directory)).Any();
        }

        /// <summary>
        /// Determines whether [has valid extension] [the specified target path].
        /// </summary>
        /// <param name="targetPath">The target path.</param>
        /// <returns>
        /// <c>true</c> if [has valid extension] [the specified target path]; otherwise, <c>false</c>.
        /// </returns>
        private bool HasValidExtension(string targetPath)
        {
            string ext = Path.GetExtension(targetPath)?.ToLower();
            // The binary comparison is case-sensitive, which works because both sides are
            // lowercased. A path without an extension yields an empty string, which never matches
            // because blank entries were removed.
            return _AllowedExtensions.Any(x => Operators.CompareString(x, ext, false) == 0);
        }
    }
}
