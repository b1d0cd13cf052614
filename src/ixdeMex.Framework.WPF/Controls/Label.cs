using System.Windows;
using Controls = System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls {

    /// <inheritdoc />
    /// <summary>
    /// A label also supporting a info text.
    /// </summary>
    public class Label : System.Windows.Controls.Label {

        /// <summary>
        /// <see cref="Info"/>
        /// </summary>
        public static readonly DependencyProperty InfoProperty;

        /// <summary>
        /// Private key so HasInfo can only follow Info through the change callback.
        /// </summary>
        private static readonly DependencyPropertyKey HasInfoPropertyKey;

        /// <summary>
        /// <see cref="HasInfo"/>
        /// </summary>
        public static readonly DependencyProperty HasInfoProperty;

        /// <summary>
        /// Kept private, so callers reach it only through the ValidationBinding wrapper; there is
        /// no change callback.
        /// </summary>
        private static readonly DependencyProperty ValidationBindingProperty;

        /// <summary>
        /// Initializes a new instance of the <see cref="Label"/> class.
        /// </summary>
        public Label() { }

        static Label() {
            // The lambda forwards the change to the instance handler, which keeps HasInfo in step
            // with Info.
            InfoProperty = DependencyProperty.Register("Info", typeof(string), typeof(Label), new FrameworkPropertyMetadata(default(string), new PropertyChangedCallback((d, e) => { ((Label)d).OnInfoChanged((string)e.OldValue, (string)e.NewValue); })));
            HasInfoPropertyKey = DependencyProperty.RegisterReadOnly("HasInfo", typeof(bool), typeof(Label), new FrameworkPropertyMetadata(false));
            HasInfoProperty = HasInfoPropertyKey.DependencyProperty;
            ValidationBindingProperty = DependencyProperty.Register("ValidationBinding", typeof(object), typeof(Label), new FrameworkPropertyMetadata(default));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Label), new FrameworkPropertyMetadata(typeof(Label)));
        }

        /// <summary>
        /// Gets or sets the info text.
        /// </summary>
        public string Info {
            get { return (string)GetValue(InfoProperty); }
            set { SetValue(InfoProperty, value); }
        }
        private void OnInfoChanged(string oldValue, string newValue) {
            // Null and empty strings both count as no info.
            HasInfo = !string.IsNullOrEmpty(newValue);
        }

        /// <summary>
        /// Queries if <see cref="Info"/> is set.
        /// </summary>
        public bool HasInfo {
            get { return (bool)GetValue(HasInfoProperty); }
            private set { SetValue(HasInfoPropertyKey, value); }
        }

        /// <summary>
        /// Gets or sets a binding to use for resulting validation state.
        /// </summary>
        public object ValidationBinding {
            get { return GetValue(ValidationBindingProperty); }
            set { SetValue(ValidationBindingProperty, value); }
        }

    }

}
