using System.Security;
using System.Windows;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// WPF's PasswordBox is sealed and its Password is no dependency property, so this control
    /// hosts one and mirrors its text into the bindable Password property (two-way by default).
    /// </summary>
    public class PasswordBox : System.Windows.Controls.ContentControl
    {
        public static readonly DependencyProperty PasswordProperty = DependencyProperty.Register(nameof(Password), typeof(string), typeof(PasswordBox),
            new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnPasswordChanged, null, true, UpdateSourceTrigger.PropertyChanged));

        private readonly System.Windows.Controls.PasswordBox _Box = new System.Windows.Controls.PasswordBox();
        private bool _UpdatingFromBox;

        public PasswordBox()
        {
            Focusable = false;
            IsTabStop = false;
            _Box.PasswordChanged += Box_PasswordChanged;
            Content = _Box;
        }

        /// <summary>
        /// The text in the box. Null clears it.
        /// </summary>
        public string Password
        {
            get => (string)GetValue(PasswordProperty);
            set => SetValue(PasswordProperty, value);
        }

        public SecureString SecurePassword => _Box.SecurePassword;

        public void Clear() => _Box.Clear();

        public new bool Focus() => _Box.Focus();

        private void Box_PasswordChanged(object sender, RoutedEventArgs e)
        {
            // The flag keeps the change callback from writing the same text back into the box,
            // which would move the caret.
            _UpdatingFromBox = true;
            try
            {
                Password = _Box.Password;
            }
            finally
            {
                _UpdatingFromBox = false;
            }
        }

        private static void OnPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (PasswordBox)d;
            if (!control._UpdatingFromBox)
            {
                control._Box.Password = (string)e.NewValue ?? string.Empty;
            }
        }
    }
}
