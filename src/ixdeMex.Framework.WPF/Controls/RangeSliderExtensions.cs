/*
 * Wraps each range-slider event in a Reactive Extensions observable: the lower and upper value
 * changes, plus drag start and drag completion on the lower, central and upper thumbs. Every
 * method captures the slider and attaches its handler only when the observable is subscribed to.
 * It detaches the handler again when that subscription is disposed, so each subscriber gets its
 * own handler.
 */
using Microsoft.VisualBasic;
using System;
using System.Reactive;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
    public sealed class RangeSliderExtensions
    {

        /// <summary>
        /// Value-change events use RangeParameterChangedEventHandler, and the second type argument
        /// fixes the emitted EventArgs type as RoutedEventArgs.
        /// </summary>
        public static IObservable<EventPattern<RoutedEventArgs>> WhenLowerValueChanged(RangeSlider target)
        {
            // target is not checked here. A null slider fails only at subscription time, when the
            // add lambda runs.
            return Observable.FromEventPattern<RangeParameterChangedEventHandler, RoutedEventArgs>(
                x => target.LowerValueChanged += x,
                x => target.LowerValueChanged -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenUpperValueChanged(RangeSlider target)
        {
            return Observable.FromEventPattern<RangeParameterChangedEventHandler, RoutedEventArgs>(
                x => target.UpperValueChanged += x,
                x => target.UpperValueChanged -= x);
        }

        /// <summary>
        /// The drag events use WPF's DragStartedEventHandler and DragCompletedEventHandler, but the
        /// observable is typed to RoutedEventArgs. A subscriber that needs offsets or cancellation
        /// must cast EventArgs to DragStartedEventArgs or DragCompletedEventArgs.
        /// </summary>
        public static IObservable<EventPattern<RoutedEventArgs>> WhenLowerThumbDragStarted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragStartedEventHandler, RoutedEventArgs>(
                x => target.LowerThumbDragStarted += x,
                x => target.LowerThumbDragStarted -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenCentralThumbDragStarted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragStartedEventHandler, RoutedEventArgs>(
                x => target.CentralThumbDragStarted += x,
                x => target.CentralThumbDragStarted -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenUpperThumbDragStarted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragStartedEventHandler, RoutedEventArgs>(
                x => target.UpperThumbDragStarted += x,
                x => target.UpperThumbDragStarted -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenLowerThumbDragCompleted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragCompletedEventHandler, RoutedEventArgs>(
                x => target.LowerThumbDragCompleted += x,
                x => target.LowerThumbDragCompleted -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenCentralThumbDragCompleted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragCompletedEventHandler, RoutedEventArgs>(
                x => target.CentralThumbDragCompleted += x,
                x => target.CentralThumbDragCompleted -= x);
        }

        public static IObservable<EventPattern<RoutedEventArgs>> WhenUpperThumbDragCompleted(RangeSlider target)
        {
            return Observable.FromEventPattern<DragCompletedEventHandler, RoutedEventArgs>(
                x => target.UpperThumbDragCompleted += x,
                x => target.UpperThumbDragCompleted -= x);
        }

    }
}
