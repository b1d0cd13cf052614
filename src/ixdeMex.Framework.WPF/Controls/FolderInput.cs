using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Input;
using Data = System.Windows.Data;


namespace ixdeMex.Framework.WPF.Controls {

    /// <summary>
    /// An input control for the user to pick a folder.
    /// </summary>
    public class FolderInput : FileInputBase {

        /// <summary>
        /// <see cref="Description"/>
        /// </summary>
        public static readonly DependencyProperty DescriptionProperty;

        /// <summary>
        /// <see cref="Folder"/>
        /// </summary>
        public static readonly DependencyProperty FolderProperty;

        /// <summary>
        /// Read-only key kept private so only this class and subclasses can set HasFolder; bindings
        /// and styles see it through HasFolderProperty.
        /// </summary>
        private static readonly DependencyPropertyKey HasFolderPropertyKey;

        /// <summary>
        /// <see cref="HasFolder"/>
        /// </summary>
        public static readonly DependencyProperty HasFolderProperty;

        /// <summary>
        /// Initializes a new instance of the <see cref="FolderInput"/> class.
        /// </summary>
        public FolderInput() { }

        static FolderInput() {
            DescriptionProperty = DependencyProperty.Register("Description", typeof(string), typeof(FolderInput), new UIPropertyMetadata(default(PropertyChangedCallback)));
            // Binds two-way and pushes on every change, so a bound source gets the path as soon as
            // the dialog or Clear sets it; the callback keeps HasFolder in step.
            FolderProperty = DependencyProperty.Register(nameof(Folder), typeof(string), typeof(FolderInput), new FrameworkPropertyMetadata(default(string), new PropertyChangedCallback(OnFolderChanged)) { DefaultUpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged, BindsTwoWayByDefault = true });
            HasFolderPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasFolder), typeof(bool), typeof(FolderInput), new PropertyMetadata(false));
            HasFolderProperty = HasFolderPropertyKey.DependencyProperty;
            DefaultStyleKeyProperty.OverrideMetadata(typeof(FolderInput), new FrameworkPropertyMetadata(typeof(FolderInput)));
        }

        /// <summary>
        /// Gets or sets the (label) text used in the back stage.
        /// </summary>
        public string Description {
            get { return Conversions.ToString(GetValue(DescriptionProperty)); }
            set { SetValue(DescriptionProperty, value); }
        }

        /// <summary>
        /// Gets or sets the currently selected folder path.
        /// </summary>
        public string Folder {
            get { return Conversions.ToString(GetValue(FolderProperty)); }
            set { SetValue(FolderProperty, value); }
        }

        /// <summary>
        /// HasFolder is derived only here, so it stays false for both null and an empty string and
        /// turns true for any non-empty path.
        /// </summary>
        private static void OnFolderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            ((FolderInput)d).HasFolder = !string.IsNullOrEmpty(Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Queries if the user has selected a folder.
        /// </summary>
        public bool HasFolder {
            get { return Conversions.ToBoolean(GetValue(HasFolderProperty)); }
            protected set { SetValue(HasFolderPropertyKey, value); }
        }

        /// <inheritdoc/>
        protected override void OnClick() {
            // The dialog is disposed when the block ends, so it must be created anew on each
            // click.
            using (var dlg = new System.Windows.Forms.FolderBrowserDialog()) {
                dlg.Description = Description;
                // The folder dialog picks exactly one existing folder, whose path is SelectedPath
                // on OK. On cancel Folder keeps its previous value; only an OK result replaces it.
                if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                    Folder = dlg.SelectedPath;
                }
            }

            // The base handler runs after the dialog closes, so it already sees the new Folder.
            base.OnClick();
        }

        /// <inheritdoc/>
        protected override void Clear_Executed(object sender, ExecutedRoutedEventArgs e) { Folder = default; }

    }

}
