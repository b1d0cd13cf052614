/*
 * Sets IsEditing to true whenever the text box or anything inside it takes focus, either through
 * the routed GotFocus event or when keyboard focus moves within it. Nothing here sets it back to
 * false. Because IsEditing binds two-way by default, a binding carries each true back to its
 * source.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class EditOnFocusBehavior : Behavior<TextBoxBase>
    {
		private static readonly global::System.Windows.DependencyProperty IsEditingProperty = global::System.Windows.DependencyProperty.Register("IsEditing", typeof(bool), typeof(EditOnFocusBehavior), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

		public EditOnFocusBehavior()
        {}

        public bool IsEditing
        {
            get
            {
                return (bool)GetValue(IsEditingProperty);
            }
            set
            {
                SetValue(IsEditingProperty, value);
            }
        }

        protected override void OnAttached()
        {
            base.OnAttached();

            AssociatedObject.GotFocus += AssociatedObject_GotFocus;
            AssociatedObject.IsKeyboardFocusWithinChanged += AssociatedObject_IsKeyboardFocusWithinChanged;
        }

        protected override void OnDetaching()
        {
            AssociatedObject.GotFocus -= AssociatedObject_GotFocus;
            AssociatedObject.IsKeyboardFocusWithinChanged -= AssociatedObject_IsKeyboardFocusWithinChanged;

            base.OnDetaching();
        }

        /// <summary>
        /// GotFocus bubbles, so focus landing on a child element also reaches this handler.
        /// </summary>
        private void AssociatedObject_GotFocus(object sender, RoutedEventArgs e)
        {
            IsEditing = true;
        }

        /// <summary>
        /// Catches keyboard focus arriving within the box. Setting true when the value is already
        /// true raises no property change.
        /// </summary>
        private void AssociatedObject_IsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (AssociatedObject.IsKeyboardFocusWithin)
            {
                IsEditing = true;
            }
        }
    }
}
