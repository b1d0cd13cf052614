/*
 * Draws a circular progress display by turning a clamped Percent value into start and end angles
 * that the control's template can render as an arc. Changes to Percent and to Reverse both go
 * through UpdateAngles, which moves one end of the arc away from the 90 degree point by 360 times
 * Percent. Each new angle is either set directly or animated over AnimateValueDuration when
 * AnimateValue is on. After that, the read-only IsComplete flag is refreshed from Percent.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Specialized progress bar control that is optmized for progress rings or circle progress displays. Provides extended rendering
    /// support such as reversing direction.
    /// 
    /// This control uses the automatic Content template display to display any type of content based on the type and/or other properties. 
    /// This means you can type control content to a plain string and the string gets displayed, or you can type to a Path, or ImageBrush and
    /// the content is rendered in the template. Non-based types can also be parsed with defined templates and converters like BoolToVisibilityConverter
    /// to display any custom type you like.
    /// </summary>
    public class ProgressEllipse : System.Windows.Controls.ContentControl
    {

        public ProgressEllipse()
            : base()
        {
        }

        /// <summary>
        /// Registers every property once for the type before any instance exists. Percent gets both
        /// a change callback and a coercion callback.
        /// </summary>
        static ProgressEllipse()
        {
            // Coercion runs before the change callback, so OnPercentChanged and UpdateAngles only
            // ever see a Percent between 0 and 1.
            _PercentProperty = DependencyProperty.Register("Percent", typeof(double), typeof(ProgressEllipse), new PropertyMetadata((double)0, (d, e) => ((ProgressEllipse)d).OnPercentChanged((double)e.OldValue, (double)e.NewValue), new CoerceValueCallback(CoercePercent)));
            _ReverseProperty = DependencyProperty.Register("Reverse", typeof(bool), typeof(ProgressEllipse), new PropertyMetadata(false, (d, e) => ((ProgressEllipse)d).OnReverseChanged((bool)e.OldValue, (bool)e.NewValue)));
            _ThicknessProperty = DependencyProperty.Register("Thickness", typeof(double), typeof(ProgressEllipse), new PropertyMetadata((double)4));
            _StartAngleProperty = DependencyProperty.Register("StartAngle", typeof(double), typeof(ProgressEllipse), new PropertyMetadata((double)90));
            // StartAngle and EndAngle both default to 90, so the arc has zero length until Percent
            // changes.
            _EndAngleProperty = DependencyProperty.Register("EndAngle", typeof(double), typeof(ProgressEllipse), new PropertyMetadata((double)90));
            _AnimateValueProperty = DependencyProperty.Register("AnimateValue", typeof(bool), typeof(ProgressEllipse), new PropertyMetadata(false));
            _AnimateValueDurationProperty = DependencyProperty.Register("AnimateValueDuration", typeof(TimeSpan), typeof(ProgressEllipse), new PropertyMetadata(System.TimeSpan.FromSeconds((double)1)));
            _IsCompletePropertyKey = DependencyProperty.RegisterReadOnly("IsComplete", typeof(bool), typeof(ProgressEllipse), new PropertyMetadata(false));
            // The public identifier comes from the key, so this line must follow the
            // RegisterReadOnly call; outside code can read IsComplete but cannot set it without
            // the private key.
            _IsCompleteProperty = IsCompletePropertyKey.DependencyProperty;

            // Points the default style lookup at this type, so the theme style keyed by
            // ProgressEllipse supplies the template instead of the ContentControl style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ProgressEllipse), new FrameworkPropertyMetadata(typeof(ProgressEllipse)));
        }

        private static DependencyProperty _PercentProperty;
        public static DependencyProperty PercentProperty
        {
            get
            {
                return _PercentProperty;
            }
        }
        
        public double Percent
        {
            get
            {
                return Convert.ToDouble(this.GetValue(PercentProperty));
            }
            set
            {
                this.SetValue(PercentProperty, value);
            }
        }

        private void OnPercentChanged(double oldValue, double newValue)
        {
            UpdateAngles();
        }

        /// <summary>
        /// Clamps the incoming value to the range 0 to 1: 1.5 becomes 1 and -0.2 becomes 0.
        /// </summary>
        static private object CoercePercent(DependencyObject d, object baseValue)
        {
            double OutputValue = Convert.ToDouble(baseValue);
            OutputValue = Math.Min((double)1, OutputValue);
            OutputValue = Math.Max((double)0, OutputValue);
            return OutputValue;
        }

        private static DependencyProperty _ReverseProperty;
        public static DependencyProperty ReverseProperty
        {
            get
            {
                return _ReverseProperty;
            }
        }
        

        public bool Reverse
        {
            get
            {
                return Convert.ToBoolean(this.GetValue(ReverseProperty));
            }
            set
            {
                this.SetValue(ReverseProperty, value);
            }
        }

        /// <summary>
        /// Resets both angles to their base positions for the new direction, then recomputes the
        /// moving end from the current Percent.
        /// </summary>
        private void OnReverseChanged(bool oldValue, bool newValue)
        {
            // Passing null removes any running or held animation; without this, an animated value
            // would keep hiding the base values assigned below.
            this.BeginAnimation(StartAngleProperty, null);
            this.BeginAnimation(EndAngleProperty, null);
            if ((newValue))
            {
                this.StartAngle = 90;
                // -270 is 90 minus 360, so in reverse mode the fixed end sits one full turn from
                // the start, and StartAngle is the end that moves.
                this.EndAngle = -270;
            }
            else
            {
                this.StartAngle = 90;
                this.EndAngle = 90;
            }

            UpdateAngles();
        }

        private static DependencyProperty _ThicknessProperty;
        public static DependencyProperty ThicknessProperty
        {
            get
            {
                return _ThicknessProperty;
            }
        }
        
        public double Thickness
        {
            get
            {
                return Convert.ToDouble(this.GetValue(ThicknessProperty));
            }
            set
            {
                this.SetValue(ThicknessProperty, value);
            }
        }

        private static DependencyProperty _StartAngleProperty;
        internal static DependencyProperty StartAngleProperty
        {
            get
            {
                return _StartAngleProperty;
            }
        }
        

        public double StartAngle
        {
            get
            {
                return Convert.ToDouble(this.GetValue(StartAngleProperty));
            }
            private set
            {
                this.SetValue(StartAngleProperty, value);
            }
        }

        private static DependencyProperty _EndAngleProperty;
        internal static DependencyProperty EndAngleProperty
        {
            get
            {
                return _EndAngleProperty;
            }
        }
        

        public double EndAngle
        {
            get
            {
                return Convert.ToDouble(this.GetValue(EndAngleProperty));
            }
            private set
            {
                this.SetValue(EndAngleProperty, value);
            }
        }

        private static DependencyProperty _AnimateValueProperty;
        public static DependencyProperty AnimateValueProperty
        {
            get
            {
                return _AnimateValueProperty;
            }
        }
        
        public bool AnimateValue
        {
            get
            {
                return Convert.ToBoolean(this.GetValue(AnimateValueProperty));
            }
            set
            {
                this.SetValue(AnimateValueProperty, value);
            }
        }

        private static DependencyProperty _AnimateValueDurationProperty;
        public static DependencyProperty AnimateValueDurationProperty
        {
            get
            {
                return _AnimateValueDurationProperty;
            }
        }
        

        public TimeSpan AnimateValueDuration
        {
            get
            {
                return (TimeSpan)this.GetValue(AnimateValueDurationProperty);
            }
            set
            {
                this.SetValue(AnimateValueDurationProperty, value);
            }
        }

        private static DependencyPropertyKey _IsCompletePropertyKey;
        private static DependencyPropertyKey IsCompletePropertyKey
        {
            get
            {
                return _IsCompletePropertyKey;
            }
        }
        

        private static DependencyProperty _IsCompleteProperty;
        public static DependencyProperty IsCompleteProperty
        {
            get
            {
                return _IsCompleteProperty;
            }
        }
        
        public bool IsComplete
        {
            get
            {
                return Convert.ToBoolean(this.GetValue(IsCompleteProperty));
            }
            private set
            {
                this.SetValue(IsCompletePropertyKey, value);
            }
        }

        /// <summary>
        /// With Percent 0.25, reverse mode sets StartAngle to 90 - 90 = 0, and forward mode sets
        /// EndAngle to StartAngle - 90, which is 0 when StartAngle is 90.
        /// </summary>
        private void UpdateAngles()
        {
            if ((this.Reverse))
            {
                double reverseAngle = 90 - 360 * this.Percent;
                UpdateAngle(StartAngleProperty, reverseAngle);
            }
            else
            {
                // This reads the current StartAngle, which OnReverseChanged resets to 90 whenever
                // Reverse turns off.
                double forwardAngle = this.StartAngle - 360 * this.Percent;
                UpdateAngle(EndAngleProperty, forwardAngle);
            }
        }

        /// <summary>
        /// Runs as async void, so callers continue without waiting, and a later Percent change can
        /// start a new animation while an earlier one is still running.
        /// </summary>
        private async void UpdateAngle(DependencyProperty prop, double value)
        {
            if (this.AnimateValue)
            {
                DoubleAnimation animation = new System.Windows.Media.Animation.DoubleAnimation(value, this.AnimateValueDuration);
                // SnapshotAndReplace hands off from any running animation on the same property, so rapid
                // Percent changes continue smoothly instead of jumping back.
                await this.BeginAnimationAsync(prop, animation, HandoffBehavior.SnapshotAndReplace);
            }
            else
            {
                this.SetValue(prop, value);
            }

            // Exact equality works because coercion turns any value of 1 or more into exactly 1.
            // When animating, this runs only after the awaited animation call returns.
            this.IsComplete = (this.Percent == 1);
        }

    }
}
