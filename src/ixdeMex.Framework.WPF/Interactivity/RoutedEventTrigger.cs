using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Represents a trigger that determines when a <see cref="RoutedEvent" /> is raised on a <see cref="FrameworkElement" />.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class RoutedEventTrigger : TriggerBase<FrameworkElement>
    {
        #region Dependency Properties

        /// <summary>
        /// Identifies the <see cref="RoutedEvent"/> dependency property.
        /// </summary>
        public static DependencyProperty RoutedEventProperty =
            DependencyProperty.Register("RoutedEvent", typeof(RoutedEvent), typeof(RoutedEventTrigger), new FrameworkPropertyMetadata(null, (d, e) => ((RoutedEventTrigger)d).OnRoutedEventChanged((RoutedEvent)e.OldValue, (RoutedEvent)e.NewValue)));

        /// <summary>
        /// Gets or sets the <see cref="RoutedEvent"/> to monitor. This is a dependency property.
        /// </summary>
        public RoutedEvent RoutedEvent
        {
            get { return (RoutedEvent)GetValue(RoutedEventProperty); }
            set { SetValue(RoutedEventProperty, value); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// The handler is moved only while attached; when detached, OnAttached picks up the current
        /// event.
        /// </summary>
        private void OnRoutedEventChanged(RoutedEvent oldValue, RoutedEvent newValue)
        {
            if (AssociatedObject != null)
            {
                if (oldValue != null)
                {
                    RemoveRoutedEventHandler(oldValue);
                }
                if (newValue != null)
                {
                    AddRoutedEventHandler(newValue);
                }
            }
        }

        /// <summary>
        /// Gets called after the trigger is attached to an AssociatedObject.
        /// </summary>
        protected override void OnAttached()
        {
            base.OnAttached();
            if (RoutedEvent != null)
            {
                AddRoutedEventHandler(RoutedEvent);
            }
        }

        /// <summary>
        /// Gets called when the trigger is being detached from its AssociatedObject, but before it has actually occurred.
        /// </summary>
        protected override void OnDetaching()
        {
            base.OnDetaching();
            if (RoutedEvent != null)
            {
                RemoveRoutedEventHandler(RoutedEvent);
            }
        }

        private void RemoveRoutedEventHandler(RoutedEvent routedEvent)
        {
            // Removal works with a new delegate because delegates to the same method on the same
            // target are equal.
            AssociatedObject.RemoveHandler(routedEvent, new RoutedEventHandler(OnRoutedEvent));
        }

        private void AddRoutedEventHandler(RoutedEvent routedEvent)
        {
            // Added without handledEventsToo, so events already marked handled do not fire the
            // trigger.
            AssociatedObject.AddHandler(routedEvent, new RoutedEventHandler(OnRoutedEvent));
        }

        private void OnRoutedEvent(object sender, RoutedEventArgs e)
        {
            // The routed event args are handed to the actions as their parameter.
            InvokeActions(e);
        }

        #endregion
    }

}
