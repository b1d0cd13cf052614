/*
 * Trigger action that saves the contents of a bound DataGrid as a CSV file chosen in a save
 * dialog. The dialog's file name, extension and filter come from DefaultFileName, DefaultExt and
 * Filter, and a missing extension or filter is derived from the file name. The data comes from the
 * grid's own copy command and is read back from the clipboard as comma separated values, so an
 * export replaces the clipboard's contents. Nothing happens when DataGridInstance is null.
 */
#region using

using ixdeMex.Framework.WPF.Interactivity;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

#endregion


namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Class Export Data Grid C S V File Action
    /// </summary>
    public class ExportDataGridCSVFileAction : System.Windows.Interactivity.TriggerAction<FrameworkElement>
    {
        /// <summary>
        /// The change callback forwards to the virtual OnDataGridInstanceChanged, which does
        /// nothing here.
        /// </summary>
        public static readonly DependencyProperty DataGridInstanceProperty = DependencyProperty.Register(nameof(DataGridInstance), typeof(DataGrid), typeof(ExportDataGridCSVFileAction), new PropertyMetadata(null, (DependencyObject d, DependencyPropertyChangedEventArgs e) => ((ExportDataGridCSVFileAction)d).OnDataGridInstanceChanged((DataGrid)e.OldValue, (DataGrid)e.NewValue)));


        /// <summary>
        /// Passed as-is to SaveFileDialog.Filter in its "description|pattern" form; when it is
        /// empty, Invoke builds one from DefaultFileName's extension.
        /// </summary>
        public static readonly DependencyProperty FilterProperty = DependencyProperty.Register(nameof(Filter), typeof(string), typeof(ExportDataGridCSVFileAction), new FrameworkPropertyMetadata(null));



        public static readonly DependencyProperty DefaultExtProperty = DependencyProperty.Register(nameof(DefaultExt), typeof(string), typeof(ExportDataGridCSVFileAction), new FrameworkPropertyMetadata(null));


        /// <summary>
        /// The coerce callback cleans each file name assigned here before it is stored.
        /// </summary>
        public static readonly DependencyProperty DefaultFileNameProperty = DependencyProperty.Register(nameof(DefaultFileName), typeof(string), typeof(ExportDataGridCSVFileAction), new FrameworkPropertyMetadata(null, null, CoerceDefaultFileName));

        #region Action

        public DataGrid DataGridInstance
        {
            get
            {
                return (DataGrid)GetValue(DataGridInstanceProperty);
            }
            set
            {
                SetValue(DataGridInstanceProperty, value);
            }
        }

        protected virtual void OnDataGridInstanceChanged(DataGrid oldValue, DataGrid newValue)
        {
        }

        #endregion Action


        #region Filter

        public string Filter
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(GetValue(FilterProperty));
            }
            set
            {
                SetValue(FilterProperty, value);
            }
        }

        #endregion Filter


        #region DefaultExt

        public string DefaultExt
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(GetValue(DefaultExtProperty));
            }
            set
            {
                SetValue(DefaultExtProperty, value);
            }
        }

        #endregion DefaultExt

        #region DefaultFileName

        public string DefaultFileName
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(GetValue(DefaultFileNameProperty));
            }
            set
            {
                SetValue(DefaultFileNameProperty, value);
            }
        }

        /// <summary>
        /// Replaces every character that is invalid in a file name with a space, so "Q1/Q2:sales"
        /// becomes "Q1 Q2 sales"; values that are null or whitespace after conversion pass through
        /// without replacement.
        /// </summary>
        private static object CoerceDefaultFileName(DependencyObject d, object baseValue)
        {
            string v = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(baseValue);
            if (!string.IsNullOrWhiteSpace(v))
            {
                char[] invalidChars = System.IO.Path.GetInvalidFileNameChars();
                int i = 0;
                int loopTo = invalidChars.Length - 1;
                for (i = 0; i <= loopTo; i++)
                {
                    char c = invalidChars[i];
                    v = v.Replace(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(c), " ");
                }
            }

            return v;
        }

        #endregion DefaultFileName


        protected override void Invoke(object parameter)
        {
            if (DataGridInstance is object)
            {
                // Releases any mouse capture before the modal dialog opens.
                _ = Mouse.Capture(null);
                try
                {
                    var dlg = new Microsoft.Win32.SaveFileDialog { FileName = DefaultFileName, DefaultExt = DefaultExt, Filter = Filter };

                    // Only a file name that has an extension can fill in a missing DefaultExt or
                    // Filter.
                    if (!string.IsNullOrEmpty(DefaultFileName) && System.IO.Path.HasExtension(DefaultFileName))
                    {
                        string extension = System.IO.Path.GetExtension(DefaultFileName);

                        if (string.IsNullOrEmpty(dlg.DefaultExt))
                        {
                            dlg.DefaultExt = extension;
                        }

                        if (string.IsNullOrEmpty(dlg.Filter) && extension.Length >= 2)
                        {
                            // Example: ".csv" gives 'c', then "C" + "sv" = "Csv", so the filter
                            // becomes "Csv Files (*.csv)|*.csv".
                            char firstChar = extension[1];
                            string capitalizedText = firstChar.ToString().ToUpper() + extension.Substring(2);

                            dlg.Filter = string.Format("{0} Files (*{1})|*{2}", capitalizedText, extension, extension);
                        }
                    }

                    // A null dialog result counts as cancel, so the grid is exported only after
                    // the user confirms.
                    if (dlg.ShowDialog().GetValueOrDefault())
                    {
                        // The copy command copies only selected cells, so all cells are selected
                        // first and unselected afterwards; an earlier selection is not restored.
                        DataGridInstance.SelectAllCells();
                        // Makes the column headers the first CSV row; the grid keeps this mode
                        // after the export.
                        DataGridInstance.ClipboardCopyMode = DataGridClipboardCopyMode.IncludeHeader;
                        ApplicationCommands.Copy.Execute(null, DataGridInstance);
                        DataGridInstance.UnselectAllCells();
                        // Reads back the CSV form that the grid's copy placed on the clipboard and
                        // writes it as UTF-8, replacing any existing file.
                        string result = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Clipboard.GetData(DataFormats.CommaSeparatedValue));
                        System.IO.File.WriteAllText(dlg.FileName, result, System.Text.Encoding.UTF8);
                    }
                }
                catch (Exception ex)
                {
                }
            }
        }
    }
}
