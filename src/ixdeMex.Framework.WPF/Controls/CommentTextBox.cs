/*
 * Tracks whether a comment is being edited: IsEditing turns true whenever the box or an element
 * inside it gains focus, and the Close command clears the text and turns it false again. Leaving
 * the box does not reset IsEditing, so within this class only Close ends editing. IsEditing binds
 * two-way by default, so a bound source sees both changes.
 */
using System.Windows;
using System.Windows.Input;
using ixdeMex.Framework.WPF.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CommentTextBox : TextBox
    {
        #region Construction

        public CommentTextBox() : base()
        {
        }

        static CommentTextBox()
        {
            CloseCommand = new RoutedCommand("Close", typeof(CommentTextBox));

            IsEditingProperty =
                DependencyProperty.Register(
                    nameof(IsEditing),
                    typeof(bool), typeof(CommentTextBox),
                    new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(CommentTextBox), new FrameworkPropertyMetadata(typeof(CommentTextBox)));

            // A class-level binding lets every instance handle CloseCommand routed to it; the
            // delegates cast the sender and call the virtual handlers, so subclasses can override
            // either one.
            CommandManager.RegisterClassCommandBinding(
                typeof(CommentTextBox),

                new CommandBinding(
                    CommentTextBox.CloseCommand,
                    delegate (object s, ExecutedRoutedEventArgs e) { ((CommentTextBox)s).OnExecutedClose(e); },
                    delegate (object s, CanExecuteRoutedEventArgs e) { ((CommentTextBox)s).OnCanExecuteClose(e); }));
        }

        #endregion
        #region Properties

        private static readonly DependencyProperty IsEditingProperty;

        public bool IsEditing
        {
            get { return (bool)GetValue(IsEditingProperty); }
            set { SetValue(IsEditingProperty, value); }
        }

        #endregion

        #region Overrides

        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);

            this.IsEditing = true;
        }

        protected override void OnIsKeyboardFocusWithinChanged(DependencyPropertyChangedEventArgs e)
        {
            if (base.IsKeyboardFocusWithin)
                this.IsEditing = true;

            base.OnIsKeyboardFocusWithinChanged(e);
        }

        #endregion
        #region Click - Command

        public static readonly RoutedCommand CloseCommand;

        protected virtual void OnCanExecuteClose(CanExecuteRoutedEventArgs e)
        {
            // Close is always reported as executable, whatever the current text or editing state.
            e.CanExecute = true;
        }

        protected virtual void OnExecutedClose(ExecutedRoutedEventArgs e)
        {
            this.Close();
        }

        #endregion
        #region Methods

        private void Close()
        {
            // Text is emptied before IsEditing drops, so anything reacting to the end of editing
            // already sees the cleared text.
            this.Text = null;
            this.IsEditing = false;
        }

        #endregion
    }
}
