/*
 * Runs the attached actions when the host element's visibility changes, filtered by Mode: on every
 * change, only on becoming visible (the default), or only on becoming hidden.
 */
using System.Windows.Interactivity;
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class IsVisibleTrigger : TriggerBase<FrameworkElement>
    {
        public static readonly DependencyProperty ModeProperty = DependencyProperty.Register("Mode", typeof(IsVisibleTriggerMode), typeof(IsVisibleTrigger), new PropertyMetadata(IsVisibleTriggerMode.WhenVisible));

        public IsVisibleTriggerMode Mode
        {
            get => (IsVisibleTriggerMode)GetValue(ModeProperty);
            set => SetValue(ModeProperty, value);
        }

        /// <summary>
        /// The handler is added here and removed in OnDetaching, so a detached trigger no longer
        /// reacts to the element.
        /// </summary>
        protected override void OnAttached() =>
            AssociatedObject.IsVisibleChanged += OnIsVisibleChanged;

        protected override void OnDetaching() =>
            AssociatedObject.IsVisibleChanged -= OnIsVisibleChanged;

        private void OnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (AssociatedObject is null)
                return;
            // Reads the element's current IsVisible instead of the event arguments.
            var isVisible = AssociatedObject.IsVisible;

            // With the default WhenVisible, hiding the element invokes nothing, while showing it
            // runs the actions.
            if (Mode == IsVisibleTriggerMode.WhenChanged ||
               (Mode == IsVisibleTriggerMode.WhenVisible && isVisible) ||
               (Mode == IsVisibleTriggerMode.WhenNotVisible && !isVisible))
            {
                InvokeActions(null);
            }
        }
    }
}
