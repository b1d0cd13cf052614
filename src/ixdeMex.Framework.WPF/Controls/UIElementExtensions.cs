/*
 * Extension methods that expose a UIElement's mouse and key routed events as Rx observables of
 * EventPattern values. Each subscription adds its own handler to the event, and disposing the
 * subscription removes it. Events raised before a subscription are not replayed, and the sequences
 * never complete on their own.
 */
using System;
using System.Windows;
using System.Windows.Input;


using System.Reactive.Linq;

namespace ixdeMex.Framework.WPF.Controls
{
    public static class UIElementExtensions
    {
        /// <summary>
        /// Subscribers receive the sender and the MouseEventArgs, so they can query the pointer
        /// position relative to any element.
        /// </summary>
        public static IObservable<System.Reactive.EventPattern<MouseEventArgs>> WhenMouseEnter(this UIElement target)
        {
            return Observable.FromEventPattern<MouseEventHandler, MouseEventArgs>(x => target.MouseEnter += x, x => target.MouseEnter -= x);
        }

        public static IObservable<System.Reactive.EventPattern<MouseEventArgs>> WhenMouseLeave(this UIElement target)
        {
            return Observable.FromEventPattern<MouseEventHandler, MouseEventArgs>(x => target.MouseLeave += x, x => target.MouseLeave -= x);
        }

        public static IObservable<System.Reactive.EventPattern<MouseEventArgs>> WhenMouseMove(this UIElement target)
        {
            return Observable.FromEventPattern<MouseEventHandler, MouseEventArgs>(x => target.MouseMove += x, x => target.MouseMove -= x);
        }

        /// <summary>
        /// MouseButtonEventArgs carries ChangedButton and ClickCount, so one stream serves every
        /// button and double clicks.
        /// </summary>
        public static IObservable<System.Reactive.EventPattern<MouseButtonEventArgs>> WhenMouseDown(this UIElement target)
        {
            return Observable.FromEventPattern<MouseButtonEventHandler, MouseButtonEventArgs>(x => target.MouseDown += x, x => target.MouseDown -= x);
        }

        public static IObservable<System.Reactive.EventPattern<MouseButtonEventArgs>> WhenMouseUp(this UIElement target)
        {
            return Observable.FromEventPattern<MouseButtonEventHandler, MouseButtonEventArgs>(x => target.MouseUp += x, x => target.MouseUp -= x);
        }

        /// <summary>
        /// Each event's Delta gives the signed wheel movement. One notch on a standard wheel is
        /// 120, negative when scrolling toward the user.
        /// </summary>
        public static IObservable<System.Reactive.EventPattern<MouseWheelEventArgs>> WhenMouseWheel(this UIElement target)
        {
            return Observable.FromEventPattern<MouseWheelEventHandler, MouseWheelEventArgs>(x => target.MouseWheel += x, x => target.MouseWheel -= x);
        }

        /// <summary>
        /// These wrap the bubbling KeyDown and KeyUp events, not the Preview ones. An element
        /// nearer the source that marks the event handled stops this handler from being called.
        /// </summary>
        public static IObservable<System.Reactive.EventPattern<KeyEventArgs>> WhenKeyDown(this UIElement target)
        {
            return Observable.FromEventPattern<KeyEventHandler, KeyEventArgs>(x => target.KeyDown += x, x => target.KeyDown -= x);
        }

        public static IObservable<System.Reactive.EventPattern<KeyEventArgs>> WhenKeyUp(this UIElement target)
        {
            return Observable.FromEventPattern<KeyEventHandler, KeyEventArgs>(x => target.KeyUp += x, x => target.KeyUp -= x);
        }
    }
}
