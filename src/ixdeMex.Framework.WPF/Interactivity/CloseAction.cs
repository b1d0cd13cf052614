/*
 * Raises the bubbling RequestClose routed event from the element it is attached to when its
 * trigger fires, by default a ButtonBase's Click or a UIElement's MouseLeftButtonDown. Nothing is
 * closed here; any ancestor that registered a handler decides what closing means.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    [DefaultTrigger(typeof(ButtonBase), typeof(System.Windows.Interactivity.EventTrigger), "Click")]
    [DefaultTrigger(typeof(UIElement), typeof(System.Windows.Interactivity.EventTrigger), "MouseLeftButtonDown")]
    public class CloseAction : TriggerAction<UIElement>
    {
        public static readonly RoutedEvent RequestCloseEvent = 
            EventManager.RegisterRoutedEvent("RequestClose", RoutingStrategy.Bubble, typeof(RequestCloseRoutedEventHandler), typeof(CloseAction));

        /// <summary>
        /// This Add/Remove pair lets XAML attach handlers as CloseAction.RequestClose. d must be a
        /// UIElement, or the cast throws.
        /// </summary>
        public static void AddRequestCloseHandler(DependencyObject d, RoutedEventHandler handler)
        {
            ((UIElement)d).AddHandler(RequestCloseEvent, handler);
        }
        public static void RemoveRequestCloseHandler(DependencyObject d, RoutedEventHandler handler)
        {
            ((UIElement)d).RemoveHandler(RequestCloseEvent, handler);
        }

        protected override void Invoke(object parameter)
        {
            var args = new RoutedEventArgs(RequestCloseEvent);
            // The trigger's parameter is ignored.
            AssociatedObject.RaiseEvent(args);
        }

    }
}
