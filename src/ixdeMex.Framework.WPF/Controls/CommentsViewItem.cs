/*
 * A single comment entry inside CommentsView that carries the comment text, author, date, icon,
 * watermark, attached files and a save command as dependency properties for its template to bind.
 * The SelectFiles command opens a multi-select file dialog and stores the chosen paths in Files.
 * When IsCreate is true, the item acts as the entry for a new comment and IsEditing follows
 * whether keyboard focus is inside it. For other items, IsEditing is left to whoever sets it.
 * Comment and Files bind two-way by default, so text and file choices flow back to a bound source.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Collections;
using Microsoft.Win32;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CommentsViewItem : ContentControl
    {
        #region Construction

        public CommentsViewItem()
        {
        }

        /// <summary>
        /// All identifiers are created here rather than at their declarations; the default style
        /// key and the class command binding are set up afterwards.
        /// </summary>
        static CommentsViewItem()
        {
            SelectFilesCommand =
                new RoutedCommand("SelectFiles", typeof(CommentsViewItem));

            IsCreateProperty =
                DependencyProperty.Register(
                    "IsCreate",
                    typeof(bool), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            IsEditingProperty =
                DependencyProperty.Register(
                    "IsEditing",
                    typeof(bool), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            IconProperty =
                DependencyProperty.Register(
                    "Icon",
                    typeof(Object), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            IconTemplateProperty =
                DependencyProperty.Register(
                    "IconTemplate",
                    typeof(DataTemplate), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            // Two-way by default, so text typed into the template reaches the bound source without
            // Mode=TwoWay on the binding.
            CommentProperty =
                DependencyProperty.Register(
                    "Comment",
                    typeof(string), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null)
                    {
                        BindsTwoWayByDefault = true,
                    });

            UserProperty =
                DependencyProperty.Register(
                    "User",
                    typeof(string), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            DateProperty =
                DependencyProperty.Register(
                    "Date",
                    typeof(DateTime), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            WatermarkProperty =
                DependencyProperty.Register(
                    "Watermark",
                    typeof(object), typeof(CommentsViewItem),
                    new UIPropertyMetadata(null));

            WatermarkTemplateProperty =
                DependencyProperty.Register(
                    "WatermarkTemplate",
                    typeof(DataTemplate), typeof(CommentsViewItem),
                    new UIPropertyMetadata(null));

            // AllowFiles defaults to false; the SelectFiles command does not consult it, so any
            // gating on it belongs to the template.
            AllowFilesProperty =
                DependencyProperty.Register(
                    "AllowFiles",
                    typeof(bool), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(false));

            // Typed IEnumerable, so the string array from the file dialog can be stored directly;
            // the two-way default carries that assignment back to the source.
            FilesProperty =
                DependencyProperty.Register(
                    "Files",
                    typeof(IEnumerable), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null)
                    {
                        BindsTwoWayByDefault = true,
                    });

            // Nothing in this class invokes SaveCommand; it is only held here for binding.
            SaveCommandProperty =
                DependencyProperty.Register(
                    "SaveCommand",
                    typeof(ICommand), typeof(CommentsViewItem),
                    new FrameworkPropertyMetadata(null));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(CommentsViewItem), new FrameworkPropertyMetadata(typeof(CommentsViewItem)));

            // Registers SelectFilesCommand once for the whole class; the delegates cast the sender
            // to CommentsViewItem and call the virtual handlers, so subclasses can change how
            // files are picked.
            CommandManager.RegisterClassCommandBinding(
                typeof(CommentsViewItem),

                new CommandBinding(
                    CommentsViewItem.SelectFilesCommand,
                    delegate (object s, ExecutedRoutedEventArgs e) { ((CommentsViewItem)s).OnExecutedSelectFiles(e); },
                    delegate (object s, CanExecuteRoutedEventArgs e) { ((CommentsViewItem)s).OnCanExecuteSelectFiles(e); }));
        }

        #endregion
        #region Properties

        public static readonly DependencyProperty IsCreateProperty;

        public bool IsCreate
        {
            get { return (bool)GetValue(IsCreateProperty); }
            set { SetValue(IsCreateProperty, value); }
        }

        public static readonly DependencyProperty IsEditingProperty;

        public bool IsEditing
        {
            get { return (bool)GetValue(IsEditingProperty); }
            set { SetValue(IsEditingProperty, value); }
        }

        public static readonly DependencyProperty IconProperty;

        public Object Icon
        {
            get { return (Object)GetValue(IconProperty); }
            set { SetValue(IconProperty, value); }
        }

        public static readonly DependencyProperty IconTemplateProperty;

        public DataTemplate IconTemplate
        {
            get { return (DataTemplate)GetValue(IconTemplateProperty); }
            set { SetValue(IconTemplateProperty, value); }
        }

        public static readonly DependencyProperty CommentProperty;

        public String Comment
        {
            get { return (String)GetValue(CommentProperty); }
            set { SetValue(CommentProperty, value); }
        }

        public static readonly DependencyProperty UserProperty;

        public String User
        {
            get { return (String)GetValue(UserProperty); }
            set { SetValue(UserProperty, value); }
        }

        public static readonly DependencyProperty DateProperty;

        public DateTime Date
        {
            get { return (DateTime)GetValue(DateProperty); }
            set { SetValue(DateProperty, value); }
        }

        public static readonly DependencyProperty WatermarkProperty;

        public object Watermark
        {
            get { return (object)GetValue(WatermarkProperty); }
            set { SetValue(WatermarkProperty, value); }
        }

        public static readonly DependencyProperty WatermarkTemplateProperty;

        public DataTemplate WatermarkTemplate
        {
            get { return (DataTemplate)GetValue(WatermarkTemplateProperty); }
            set { SetValue(WatermarkTemplateProperty, value); }
        }

        #region Files

        public static readonly DependencyProperty AllowFilesProperty;

        public bool AllowFiles
        {
            get { return (bool)GetValue(AllowFilesProperty); }
            set { SetValue(AllowFilesProperty, value); }
        }

        public static readonly DependencyProperty FilesProperty;

        public IEnumerable Files
        {
            get { return (IEnumerable)GetValue(FilesProperty); }
            set { SetValue(FilesProperty, value); }
        }

        #endregion

        public static readonly DependencyProperty SaveCommandProperty;

        public ICommand SaveCommand
        {
            get { return (ICommand)GetValue(SaveCommandProperty); }
            set { SetValue(SaveCommandProperty, value); }
        }

        #endregion
        #region Click - Command

        public static readonly RoutedCommand SelectFilesCommand;

        protected virtual void OnCanExecuteSelectFiles(CanExecuteRoutedEventArgs e)
        {
            // Selecting files is always allowed at the command level, regardless of AllowFiles.
            e.CanExecute = true;
        }

        protected virtual void OnExecutedSelectFiles(ExecutedRoutedEventArgs e)
        {
            // Focus is requested before the modal dialog opens. On a create item, if the request
            // succeeds, keyboard focus moves inside and OnIsKeyboardFocusWithinChanged turns
            // IsEditing true.
            this.Focus();

            // create and execute the dialog and get selected files afterwards (if selected)
            var dlg = new OpenFileDialog { Multiselect = true };

            // ShowDialog returns a nullable bool, so a cancelled or dismissed dialog (false or
            // null) leaves Files untouched. A confirmed choice replaces the whole collection:
            // picking two files sets Files to a two-element path array and discards any earlier
            // selection.
            if (dlg.ShowDialog() == true)
                this.Files = dlg.FileNames;
        }

        #endregion

        #region Overrides

        /// <summary>
        /// This override and OnLostFocus only pass through to the base class and add no behavior.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);
        }
        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
        }

        protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
        {
            // Only a create item ties IsEditing to focus: moving focus to a child keeps it true,
            // and focus leaving the item sets it false.
            if (this.IsCreate)
            {
                this.IsEditing = this.IsKeyboardFocusWithin;

                if (!this.IsKeyboardFocusWithin)
                {
                    // When focus leaves, the element focused in this item's focus scope and the
                    // item's own IsFocused value are written to the console; this changes no
                    // state.
                    Console.WriteLine(FocusManager.GetFocusedElement(this));
                    Console.WriteLine(this.IsFocused);
                }
            }
            base.OnIsKeyboardFocusWithinChanged(e);
        }

        #endregion
    }
}
