/*
 * Holds XAML trigger actions that show a file, folder or image dialog, write the result into a
 * bindable property, and then run a bound command, plus a drop check and an attached property that
 * binds a TokenField to an autocomplete view model. Each dialog action follows the same order: it
 * releases mouse capture, shows a modal dialog, stores the result, and only then calls CanExecute
 * and Execute. That order lets a two-way binding carry the chosen path to the source before the
 * command reads it. The file and folder selectors reset their result properties to null
 * afterwards, so the result is visible only while the command runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Interactivity;
using Microsoft.VisualBasic;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Win32;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Controls;
using ixdeMex.Framework.Core.Collections;
using ixdeMex.Framework.Core.MVVM;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Opens a save dialog only when Command is set. The chosen path is written to FileName and is
    /// also passed directly as the command parameter.
    /// </summary>
    public class SaveFileAction : TriggerAction<FrameworkElement>
    {
        /// <summary>
        /// The change callback forwards old and new values to the virtual OnCommandChanged, so
        /// subclasses can react to a command swap.
        /// </summary>
        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(SaveFileAction), new PropertyMetadata(null, delegate(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                ((SaveFileAction)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue);
            }));
        public ICommand Command
        {
            get
            {
                return (ICommand)GetValue(CommandProperty);
            }
            set
            {
                SetValue(CommandProperty, value);
            }
        }

        /// <summary>
        /// This is empty here and exists only as an override point for subclasses.
        /// </summary>
        protected virtual void OnCommandChanged(ICommand oldValue, ICommand newValue)
        {
        }
        public static readonly DependencyProperty FilterProperty =
            DependencyProperty.Register("Filter", typeof(string), typeof(SaveFileAction), new FrameworkPropertyMetadata(null));

        public static readonly DependencyProperty DefaultExtProperty =
            DependencyProperty.Register("DefaultExt", typeof(string), typeof(SaveFileAction), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Each assigned value runs through CoerceDefaultFileName before it is stored.
        /// </summary>
        public static readonly DependencyProperty DefaultFileNameProperty =
            DependencyProperty.Register("DefaultFileName", typeof(string), typeof(SaveFileAction),
                                        new FrameworkPropertyMetadata(null, null, CoerceDefaultFileName));

        public string Filter
        {
            get { return (string)GetValue(FilterProperty); }
            set { SetValue(FilterProperty, value); }
        }
        public string DefaultExt
        {
            get { return (string)GetValue(DefaultExtProperty); }
            set { SetValue(DefaultExtProperty, value); }
        }
        public string DefaultFileName
        {
            get { return (string)GetValue(DefaultFileNameProperty); }
            set { SetValue(DefaultFileNameProperty, value); }
        }
        /// <summary>
        /// Replaces every character that is invalid in a file name with a space. For example,
        /// "a:b?.txt" becomes "a b .txt" on Windows. Because path separators are invalid file name
        /// characters too, a directory part cannot survive here. Null, empty or whitespace-only
        /// values are returned unchanged.
        /// </summary>
        private static object CoerceDefaultFileName(DependencyObject d, object baseValue)
        {
            var path = (string)baseValue;
            if (!String.IsNullOrWhiteSpace(path))
            {
                char[] invalidPathChars = System.IO.Path.GetInvalidFileNameChars();
                foreach (var c in invalidPathChars)
                {
                    path = path.Replace(c.ToString(), " ");
                }
            }
            return path;
        }

        /// <summary>
        /// Binds two-way by default, so setting it in Invoke pushes the chosen path back to the
        /// bound source without extra binding markup.
        /// </summary>
        public static readonly DependencyProperty FileNameProperty =
            DependencyProperty.Register("FileName", typeof(string), typeof(SaveFileAction),
                                        new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public string FileName
        {
            get { return (string)GetValue(FileNameProperty); }
            set { SetValue(FileNameProperty, value); }
        }

        protected override void Invoke(object parameter)
        {
            if (Command != null)
            {
                // Releasing capture before the modal dialog keeps the triggering element from
                // holding the mouse while the dialog is open.
                Mouse.Capture(null);
                try
                {
                    var dlg = new SaveFileDialog { FileName = DefaultFileName, DefaultExt = DefaultExt, Filter = Filter };

                    // DefaultExt and Filter are derived from the default file name only when they
                    // were not set explicitly.
                    if (!String.IsNullOrEmpty(DefaultFileName) && System.IO.Path.HasExtension(DefaultFileName))
                    {
                        var ext = System.IO.Path.GetExtension(DefaultFileName);
                        if (String.IsNullOrEmpty(dlg.DefaultExt))
                        {
                            dlg.DefaultExt = ext;
                        }
                        // The length guard protects the ext[1] access. For "report.csv", ext is
                        // ".csv", name is "Csv", and Filter becomes "Csv Files (*.csv)|*.csv". For
                        // ".x", Substring(2) yields "", so the name is "X".
                        if (String.IsNullOrEmpty(dlg.Filter) && ext.Length >= 2)
                        {
                            var name = ext[1].ToString().ToUpper() + ext.Substring(2);
                            dlg.Filter = String.Format("{0} Files (*{1})|*{2}", name, ext, ext);
                        }
                    }

                    // ShowDialog returns a nullable bool, and only an explicit true (the user
                    // confirmed) continues.
                    if (dlg.ShowDialog() == true)
                    {
                        // FileName is assigned before CanExecute, so both the binding and the
                        // command see the same path.
                        FileName = dlg.FileName;
                        if (Command.CanExecute(FileName))
                        {
                            Command.Execute(FileName);
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }

    /// <summary>
    /// Opens an open-file dialog. Results go only through FileName and FileNames, and the command
    /// receives CommandParameter, so handlers must read the paths from their bound properties.
    /// </summary>
    public class SelectFileAction : TriggerAction<FrameworkElement>
    {
        public static readonly DependencyProperty FileNameProperty =
            DependencyProperty.Register("FileName", typeof(string), typeof(SelectFileAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public string FileName
        {
            get { return (string)GetValue(FileNameProperty); }
            set { SetValue(FileNameProperty, value); }
        }

        /// <summary>
        /// Holds every selected path, which is more than one only when IsMultiselect is true.
        /// FileName holds the first of them.
        /// </summary>
        public static readonly DependencyProperty FileNamesProperty =
            DependencyProperty.Register("FileNames", typeof(IEnumerable<string>), typeof(SelectFileAction), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public IEnumerable<string> FileNames
        {
            get { return (IEnumerable<string>)GetValue(FileNamesProperty); }
            set { SetValue(FileNamesProperty, value); }
        }

        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(SelectFileAction), new PropertyMetadata(null));
        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.Register("CommandParameter", typeof(object), typeof(SelectFileAction), new PropertyMetadata(null));
        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        public static readonly DependencyProperty FilterProperty =
            DependencyProperty.Register("Filter", typeof(string), typeof(SelectFileAction), new FrameworkPropertyMetadata(null));
        public string Filter
        {
            get { return (string)GetValue(FilterProperty); }
            set { SetValue(FilterProperty, value); }
        }

        public static readonly DependencyProperty IsMultiselectProperty =
            DependencyProperty.Register("IsMultiselect", typeof(bool), typeof(SelectFileAction), new FrameworkPropertyMetadata(false));
        public bool IsMultiselect
        {
            get { return (bool)GetValue(IsMultiselectProperty); }
            set { SetValue(IsMultiselectProperty, value); }
        }

        #region invoke
        /// <summary>
        /// Command null means no dialog is shown at all.
        /// </summary>
        protected override void Invoke(object parameter)
        {
            if (Command != null)
            {
                Mouse.Capture(null);
                try
                {
                    var dlg = CreateDialog();

                    if (dlg.ShowDialog() == true)
                    {
                        FileName = dlg.FileName;
                        FileNames = dlg.FileNames;
                        // The command gets CommandParameter, not a path; the paths must already be
                        // in the bound properties by this point.
                        if (Command.CanExecute(CommandParameter))
                        {
                            Command.Execute(CommandParameter);
                        }
                    }

                    // Clearing runs on cancel as well. Without it, picking the same file twice
                    // would set an equal value, which raises no property change, so the source
                    // would not be updated the second time.
                    FileName = null;
                    FileNames = null;
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// The dialog is rebuilt on every call, so changes to Filter or IsMultiselect take effect
        /// on the next invoke.
        /// </summary>
        private OpenFileDialog CreateDialog()
        {
            var dlg = new OpenFileDialog();
            dlg.Filter = Filter;
            dlg.Multiselect = IsMultiselect;
            return dlg;
        }
        #endregion
    }
    /// <summary>
    /// Picks a folder with the Windows Forms folder browser and exposes it through FolderName only
    /// for the duration of the command call.
    /// </summary>
    public class SelectFolderAction : TriggerAction<FrameworkElement>
    {
        private string[] m_AllowedExtensions;

        public static readonly DependencyProperty FolderNameProperty =
            DependencyProperty.Register("FolderName", typeof(string), typeof(SelectFolderAction),
                                        new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public string FolderName
        {
            get { return (string)GetValue(FolderNameProperty); }
            set { SetValue(FolderNameProperty, value); }
        }

        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(SelectFolderAction), new PropertyMetadata(null));
        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public static readonly DependencyProperty CommandParameterProperty =
            DependencyProperty.Register("CommandParameter", typeof(object), typeof(SelectFolderAction), new PropertyMetadata(null));
        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        #region constructor
        public SelectFolderAction()
        {
            m_AllowedExtensions = new string[0];
        }
        #endregion

        #region invoke
        /// <summary>
        /// Unlike the file actions, there is no exception handler here, so errors from the dialog
        /// or the command propagate to the caller.
        /// </summary>
        protected override void Invoke(object parameter)
        {
            if (Command != null)
            {
                Mouse.Capture(null);
                // The Windows Forms dialog is disposable, and the using block releases it before
                // FolderName is reset.
                using (var dlg = CreateDialog())
                {
                    // The existence check here stops a stale path from reaching FolderName.
                    if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK && Directory.Exists(dlg.SelectedPath))
                    {
                        FolderName = dlg.SelectedPath;
                        if (Command.CanExecute(CommandParameter))
                        {
                            Command.Execute(CommandParameter);
                        }
                    }
                }
                // Runs after cancel too, for the same equal-value reason as in SelectFileAction:
                // the next selection of the same folder still raises a change.
                FolderName = null;
            }
        }

        private System.Windows.Forms.FolderBrowserDialog CreateDialog()
        {
            return new System.Windows.Forms.FolderBrowserDialog();
        }
        #endregion
    }

    /// <summary>
    /// Reads the whole chosen file into ImageData and then runs the command with a null parameter.
    /// Command is optional here: the dialog appears even without it.
    /// </summary>
    public class SelectImageAction : TriggerAction<UIElement>
    {
        public static readonly DependencyProperty ImageDataProperty =
            DependencyProperty.Register("ImageData", typeof(byte[]), typeof(SelectImageAction),
                                        new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public byte[] ImageData
        {
            get { return (byte[])GetValue(ImageDataProperty); }
            set { SetValue(ImageDataProperty, value); }
        }

        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register("Command", typeof(ICommand), typeof(SelectImageAction),
                                        new FrameworkPropertyMetadata(null));
        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        /// <summary>
        /// The default filter limits the dialog to JPEG and PNG extensions. The filter checks names
        /// only, not the file contents.
        /// </summary>
        public static readonly DependencyProperty FilterProperty =
            DependencyProperty.Register("Filter", typeof(string), typeof(SelectImageAction),
                                        new FrameworkPropertyMetadata("Image files (*.jpg, *.jpeg, *.jpe, *.jfif, *.png) | *.jpg; *.jpeg; *.jpe; *.jfif; *.png"));
        public string Filter
        {
            get { return (string)GetValue(FilterProperty); }
            set { SetValue(FilterProperty, value); }
        }

        #region invoke
        protected override void Invoke(object parameter)
        {
            Mouse.Capture(null);
            try
            {
                var dlg = new OpenFileDialog();
                dlg.Filter = Filter;

                if (dlg.ShowDialog() == true)
                {
                    // The full file is loaded into memory. ImageData is not cleared afterwards, so
                    // the bytes stay bound after the command finishes.
                    ImageData = File.ReadAllBytes(dlg.FileName);
                    if (Command != null && Command.CanExecute(null))
                    {
                        Command.Execute(null);
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion
    }
    /// <summary>
    /// Invoke is empty, so the trigger does nothing when fired; what this class contributes is its
    /// CanDrop answer.
    /// </summary>
    public class ValidDataDropAction : DropDataAction, ICanDrop
    {
        #region constructor
        public ValidDataDropAction()
        { }
        #endregion

        #region interface ICanDrop
        /// <summary>
        /// Accepts a drop only if the data carries an entry keyed by the DragBehavior type and the
        /// inherited IsObjectValidDataType accepts that entry.
        /// </summary>
        public bool CanDrop(IDataObject data)
        {
            return data.GetDataPresent(typeof(DragBehavior)) &&
                   IsObjectValidDataType(data.GetData(typeof(DragBehavior)));
        }
        protected override void Invoke(object parameter)
        { }
        #endregion
    }

    /// <summary>
    /// Provides the attached Source property that connects a TokenField to an AutoCompleteViewModel
    /// through four bindings.
    /// </summary>
    public sealed class AutoComplete
    {
        #region constructor
        public AutoComplete()
        { }
        #endregion
        #region dependency property Source
        public static readonly DependencyProperty SourceProperty =
            DependencyProperty.RegisterAttached("Source", typeof(AutoCompleteViewModel), typeof(AutoComplete),
                                                new FrameworkPropertyMetadata(null, SourceChanged));
        public static AutoCompleteViewModel GetSource(DependencyObject d)
        {
            return (AutoCompleteViewModel)d.GetValue(SourceProperty);
        }
        public static void SetSource(DependencyObject d, AutoCompleteViewModel value)
        {
            d.SetValue(SourceProperty, value);
        }
        /// <summary>
        /// Only TokenField targets react; on any other element the value is stored but has no
        /// effect. A new view model replaces the existing bindings, and null removes all four,
        /// leaving the local values in place.
        /// </summary>
        private static void SourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as TokenField;
            if (control != null)
            {
                if (e.NewValue != null && e.NewValue is AutoCompleteViewModel)
                {
                    control.SetBinding(TokenField.IsAutoCompleteLoadingProperty, new Binding("IsLoading") { Source = e.NewValue });
                    // OneWayToSource makes the control's drop-down state drive the view model's
                    // Show and never the reverse.
                    control.SetBinding(TokenField.IsDropDownOpenProperty, new Binding("Show") { Source = e.NewValue, Mode = BindingMode.OneWayToSource });
                    control.SetBinding(TokenField.TextProperty, new Binding("SearchText") { Source = e.NewValue });
                    control.SetBinding(TokenField.ItemsSourceProperty, new Binding("AvailableItems") { Source = e.NewValue });
                }
                else
                {
                    BindingOperations.ClearBinding(control, TokenField.IsAutoCompleteLoadingProperty);
                    BindingOperations.ClearBinding(control, TokenField.IsDropDownOpenProperty);
                    BindingOperations.ClearBinding(control, TokenField.TextProperty);
                    BindingOperations.ClearBinding(control, TokenField.ItemsSourceProperty);
                }
            }
        }
        #endregion
    }
}
