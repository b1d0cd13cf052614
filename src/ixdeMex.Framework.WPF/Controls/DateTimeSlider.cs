/*
 * Presents a WPF slider whose minimum, maximum and value are DateTime dependency properties,
 * replacing the inherited double ones. Each DateTime change is copied into the base Slider as a
 * tick count, so the slider's track measures ticks. Base value changes, such as from dragging, are
 * turned back into a DateTime, and a shared flag stops the two value properties from echoing each
 * other.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DateTimeSlider : Slider
    {
        /// <summary>
        /// True while one of the two value properties is being written from the other, so the
        /// change notification this causes is not copied back.
        /// </summary>
        private bool _IsUpdatingValue = false;

        /// <summary>
        /// Every change is mirrored into the base Minimum as ticks; with the MinValue default the
        /// base range starts at zero ticks.
        /// </summary>
        public static DependencyProperty MinimumProperty = DependencyProperty.Register(nameof(Minimum), typeof(DateTime), typeof(DateTimeSlider), new FrameworkPropertyMetadata(DateTime.MinValue, (d, e) => ((DateTimeSlider)d).OnMinimumDateTimeChanged((DateTime)e.OldValue, (DateTime)e.NewValue)));
        public static DependencyProperty MaximumProperty = DependencyProperty.Register(nameof(Maximum), typeof(DateTime), typeof(DateTimeSlider), new FrameworkPropertyMetadata(DateTime.MinValue, (d, e) => ((DateTimeSlider)d).OnMaximumDateTimeChanged((DateTime)e.OldValue, (DateTime)e.NewValue)));
        /// <summary>
        /// Binds two-way by default, so dragging the slider updates a bound DateTime source.
        /// </summary>
        public static DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(DateTime), typeof(DateTimeSlider), new FrameworkPropertyMetadata(DateTime.MinValue, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((DateTimeSlider)d).OnValueDateTimeChanged((DateTime)e.OldValue, (DateTime)e.NewValue)));

        public DateTimeSlider()
        {
        }

        public new DateTime Minimum
        {
            get { return (DateTime)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }
        private void OnMinimumDateTimeChanged(DateTime oldValue, DateTime newValue)
        {
            base.Minimum = newValue.Ticks;
        }

        public new DateTime Maximum
        {
            get { return (DateTime)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }
        private void OnMaximumDateTimeChanged(DateTime oldValue, DateTime newValue)
        {
            base.Maximum = newValue.Ticks;
        }

        public new DateTime Value
        {
            get { return (DateTime)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }
        private void OnValueDateTimeChanged(DateTime oldValue, DateTime newValue)
        {
            // Writing base.Value raises OnValueChanged, which skips converting back while the flag
            // is set.
            if (!_IsUpdatingValue)
            {
                _IsUpdatingValue = true;
                base.Value = newValue.Ticks;
                _IsUpdatingValue = false;
            }
        }

        /// <summary>
        /// Runs for every change to the base double value, including drags and changes made here
        /// from the DateTime side.
        /// </summary>
        protected override void OnValueChanged(double oldValue, double newValue)
        {
            if (!_IsUpdatingValue)
            {
                // Rounding and the checked cast turn the double back into whole ticks; ticks
                // above DateTime's maximum, which rounding can reach, are clamped to it.
                Value = new DateTime(Math.Min(checked((long)Math.Round(newValue)), DateTime.MaxValue.Ticks));
            }
            base.OnValueChanged(oldValue, newValue);
        }
    }
}
