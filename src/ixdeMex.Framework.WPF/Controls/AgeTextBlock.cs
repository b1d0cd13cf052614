/*
 * Shows the value of an Age object as text and refreshes it on a DispatcherTimer, so the shown age
 * keeps moving while the control is on screen. The timer runs only from the moment the control
 * becomes visible until it is hidden or unloaded, and each start redraws the text at once. Changes
 * to Age or NullValue also redraw immediately. Every redraw goes through UpdateText, which falls
 * back to NullValue when there is no age to show.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    public class AgeTextBlock : TextBlock
    {
        readonly DispatcherTimer _Timer;
        /// <summary>
        /// Defaults to one second; the change callback copies each new value straight into the
        /// timer, whether it is running or stopped.
        /// </summary>
        public static readonly DependencyProperty IntervalProperty = DependencyProperty.Register(nameof(Interval), typeof(TimeSpan), typeof(AgeTextBlock), new FrameworkPropertyMetadata(TimeSpan.FromSeconds(1), (d, e) => ((AgeTextBlock)d).OnIntervalUpdated((TimeSpan)e.OldValue, (TimeSpan)e.NewValue)));
        public static readonly DependencyProperty AgeProperty = DependencyProperty.Register(nameof(Age), typeof(Age), typeof(AgeTextBlock), new FrameworkPropertyMetadata(null, (d, e) => ((AgeTextBlock)d).OnAgeUpdated((Age)e.OldValue, (Age)e.NewValue)));
        public static readonly DependencyProperty NullValueProperty = DependencyProperty.Register(nameof(NullValue), typeof(string), typeof(AgeTextBlock), new FrameworkPropertyMetadata("--", (d, e) => ((AgeTextBlock)d).OnNullValueUpdated((string)e.OldValue, (string)e.NewValue)));

        public AgeTextBlock()
        {
            // Render priority lets ticks run ahead of lower-priority dispatcher work. Interval
            // here reads the dependency property, which at construction still holds its one-second
            // default.
            _Timer = new DispatcherTimer(DispatcherPriority.Render)
            {
                Interval = Interval
            };

            _Timer.Tick += (sender, e) => UpdateText();
            IsVisibleChanged += OnIsVisibleChanged;
            Unloaded += OnUnloaded;
        }

        public TimeSpan Interval
        {
            get { return (TimeSpan)GetValue(IntervalProperty); }
            set { SetValue(IntervalProperty, value); }
        }

        private void OnIntervalUpdated(TimeSpan oldValue, TimeSpan newValue)
        {
            _Timer.Interval = newValue;
        }

        public Age Age
        {
            get { return (Age)GetValue(AgeProperty); }
            set { SetValue(AgeProperty, value); }
        }

        private void OnAgeUpdated(Age oldValue, Age newValue)
        {
            UpdateText();
        }

        public string NullValue
        {
            get { return (string)GetValue(NullValueProperty); }
            set { SetValue(NullValueProperty, value); }
        }

        private void OnNullValueUpdated(string oldValue, string newValue)
        {
            // immediately updates the text
            UpdateText();
        }

        /// <summary>
        /// A hidden control stops ticking. Becoming visible draws the current text before starting
        /// the timer, so no stale value shows until the first tick.
        /// </summary>
        private void OnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (IsVisible)
            {
                StartTimer();
            }
            else
            {
                StopTimer();
            }
        }

        private void OnUnloaded(object sender, RoutedEventArgs e)
        {
            StopTimer();
        }

        private void StartTimer()
        {
            UpdateText();
            _Timer.Start();
        }

        private void StopTimer()
        {
            _Timer.Stop();
        }

        private void UpdateText()
        {
            // NullValue ("--" by default) is shown when Age is null or when its GetCurrentValue
            // returns null.
            this.Text = Age?.GetCurrentValue() ?? NullValue;
        }
    }
}
