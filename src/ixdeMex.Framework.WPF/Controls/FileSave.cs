/*
 * Lets the user pick a save path in a dialog and stores that path in File. It overrides the click
 * and Clear-command hooks that FileInputBase declares. File binds two-way by default, and its
 * change callback keeps the read-only HasFile flag in step. DefaultFileName is coerced to replace
 * invalid file-name characters with spaces, and together with DefaultExt and Filter it seeds the
 * dialog. When DefaultExt or Filter is empty and DefaultFileName has an extension, the missing
 * value is derived from that extension.
 */
using System.Windows;
using System.Windows.Input;
using Microsoft.Win32;


namespace ixdeMex.Framework.WPF.Controls
{






    /// <summary>
    /// Control to input a file name to save.
    /// </summary>
    public class FileSave : FileInputBase
    {
        #region  Filter 

        public static readonly DependencyProperty FilterProperty;
        /// <summary>
        /// Gets or sets the filter.
        /// </summary>
        /// <value>The filter that specifies the file extension options.</value>
        public string Filter
        {
            get
            {
                return System.Convert.ToString(GetValue(FilterProperty));
            }

            set
            {
                SetValue(FilterProperty, value);
            }
        }
        #endregion

        #region  File 

        public static readonly DependencyProperty FileProperty;

        /// <summary>
        /// Gets or sets the file with full path.
        /// </summary>
        /// <value>The file name and path.</value>
        public string File
        {
            get
            {
                return System.Convert.ToString(GetValue(FileProperty));
            }

            set
            {
                SetValue(FileProperty, value);
            }
        }

        /// <summary>
        /// Runs from the File change callback registered in the static constructor. Null and empty
        /// clear HasFile; a whitespace-only path still sets it to true.
        /// </summary>
        private void OnFileChanged(string oldValue, string newValue)
        {
            HasFile = !string.IsNullOrEmpty(newValue);
        }
        #endregion

        #region  HasFile 

        /// <summary>
        /// The key stays private, so only this class and its subclasses (through the protected
        /// setter) can write HasFile, while bindings see only the read-only HasFileProperty.
        /// </summary>
        private static readonly DependencyPropertyKey HasFilePropertyKey;
        public static readonly DependencyProperty HasFileProperty;
        /// <summary>
        /// Gets or sets a value indicating whether this instance has file.
        /// </summary>
        public bool HasFile
        {
            get
            {
                return System.Convert.ToBoolean(GetValue(HasFileProperty));
            }

            protected set
            {
                SetValue(HasFilePropertyKey, value);
            }
        }
        #endregion

        #region  DefaultExt 

        public static readonly DependencyProperty DefaultExtProperty;
        /// <summary>
        /// Gets or sets the default extension. e.g. ".txt"
        /// </summary>
        public string DefaultExt
        {
            get
            {
                return System.Convert.ToString(GetValue(DefaultExtProperty));
            }

            set
            {
                SetValue(DefaultExtProperty, value);
            }
        }
        #endregion

        #region  DefaultFileName 

        public static readonly DependencyProperty DefaultFileNameProperty;
        /// <summary>
        /// Gets or sets the default name of the file.
        /// </summary>
        /// <value>The name of the file.</value>
        public string DefaultFileName
        {
            get
            {
                return System.Convert.ToString(GetValue(DefaultFileNameProperty));
            }

            set
            {
                SetValue(DefaultFileNameProperty, value);
            }
        }

        /// <summary>
        /// Runs on every DefaultFileName set. Null or whitespace-only input skips the loop, and a
        /// null base value comes back as an empty string through Convert.ToString.
        /// </summary>
        private static object CoerceDefaultFileName(DependencyObject d, object baseValue)
        {
            string DefaultFileName = System.Convert.ToString(baseValue);
            if (!string.IsNullOrWhiteSpace(DefaultFileName))
            {
                char[] invalidFileNameChars = System.IO.Path.GetInvalidFileNameChars();
                var loopTo = invalidFileNameChars.Length - 1;
                for (int i = 0; i <= loopTo; i++)
                {
                    char c = invalidFileNameChars[i];
                    // Each invalid character becomes a space with no trimming, so "a:b?.txt"
                    // becomes "a b .txt".
                    DefaultFileName = DefaultFileName.Replace(System.Convert.ToString(c), " ");
                }
            }

            return DefaultFileName;
        }
        #endregion


        /// <summary>
        /// Static constructor
        /// </summary>
        /// <remarks>Setting all property metadata including overrides</remarks>
        static FileSave()
        {
            FilterProperty = DependencyProperty.Register("Filter", typeof(string), typeof(FileSave), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
            // File pushes each change to its binding source immediately rather than on focus loss.
            // Its callback hands the old and new values to OnFileChanged as strings.
            FileProperty = DependencyProperty.Register("File", typeof(string), typeof(FileSave), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((FileSave)d).OnFileChanged(System.Convert.ToString(e.OldValue), System.Convert.ToString(e.NewValue))) { DefaultUpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged });
            // The public HasFileProperty on the next line must be taken from this same key, or
            // writes through the key would not reach it.
            HasFilePropertyKey = DependencyProperty.RegisterReadOnly("HasFile", typeof(bool), typeof(FileSave), new PropertyMetadata(false));
            HasFileProperty = HasFilePropertyKey.DependencyProperty;
            DefaultExtProperty = DependencyProperty.Register(nameof(DefaultExt), typeof(string), typeof(FileSave), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
            // Because the coercion is registered here, the DefaultFileName getter and the dialog
            // always see the sanitised value.
            DefaultFileNameProperty = DependencyProperty.Register(nameof(DefaultFileName), typeof(string), typeof(FileSave), new FrameworkPropertyMetadata(null, (PropertyChangedCallback)null, new CoerceValueCallback(CoerceDefaultFileName)));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(FileSave), new FrameworkPropertyMetadata(typeof(FileSave)));
        }

        /// <summary>
        /// Handles the <see cref="OnClick"/> event.
        /// </summary>
        protected override void OnClick()
        {
            // The dialog starts from the current property values, and any of them may be empty.
            var sd = new SaveFileDialog() { FileName = DefaultFileName, DefaultExt = DefaultExt, Filter = Filter };
            // DefaultExt and Filter are filled from DefaultFileName only when it has an extension
            // and they were left empty.
            if (!string.IsNullOrEmpty(DefaultFileName) && System.IO.Path.HasExtension(DefaultFileName))
            {
                string ext = System.IO.Path.GetExtension(DefaultFileName);
                if (string.IsNullOrEmpty(sd.DefaultExt))
                    sd.DefaultExt = ext;
                // The length check guarantees ext[1], the first character after the dot, exists.
                if (string.IsNullOrEmpty(sd.Filter) && ext.Length >= 2)
                {
                    // For ".txt" the description is "Txt", and the filter becomes "Txt Files
                    // (*.txt)|*.txt".
                    string Description = System.Convert.ToString(ext[1]).ToUpper() + ext.Substring(2);
                    sd.Filter = string.Format("{0} Files (*{1})|*{2}", Description, ext, ext);
                }
            }
            var dialogResult = sd.ShowDialog();
            // Cancel or close yields false or null, and File then keeps its previous value.
            if (dialogResult.GetValueOrDefault())
            {
                File = sd.FileName;
            }

            // The base click logic runs after File is updated, whether or not the dialog was
            // accepted.
            base.OnClick();
        }

        /// <summary>
        /// Handles the <see cref="Clear_Executed"/> event.
        /// </summary>
        /// <param name="sender">Sender of the event.</param>
        /// <param name="e">Event data.</param>
        protected override void Clear_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Setting File to null goes through OnFileChanged and turns HasFile off.
            File = null;
        }
    }
}
