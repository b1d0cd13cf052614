/*
 * Edits a non-negative TimeSpan through a WPF control that keeps one Value property in step with
 * separate Days, Hours, Minutes and Seconds properties. A change to Value splits it into the
 * parts, and a change to any part rebuilds Value. Two private flags stop each direction from
 * feeding back into the other. Value and every part are coerced before they are stored, so
 * negative amounts and out-of-range minutes or seconds are replaced before any TimeSpan
 * arithmetic. AllowDays decides whether whole days live in Days or are folded into Hours, and the
 * remaining members carry header properties borrowed from HeaderedContentControl and keep the
 * header in the logical tree.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Lookless control: it holds state and the part/value synchronization, while its visuals come
    /// from the default style chosen in the static constructor.
    /// </summary>
    public class TimeSpanPicker : Control
    {
        /// <summary>
        /// Puts the header first in the logical-children enumeration, matching OnHeaderChanged,
        /// which registers it as a logical child. A null header is skipped rather than yielded.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                if (Header != null)
                    yield return Header;
                // The base enumerator may be null, hence the check before walking it.
                var children = base.LogicalChildren;
                if (children != null)
                    while (children.MoveNext())
                        yield return children.Current;
            }
        }

        /// <summary>
        /// Defaults to zero. CoerceValueProperty runs before a value is stored, and ValueUpdated
        /// runs after a real change, which then re-splits the value into the part properties.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(TimeSpan), typeof(TimeSpanPicker), new UIPropertyMetadata(TimeSpan.Zero, ValueUpdated, CoerceValueProperty));

        public TimeSpan Value
        {
            get => (TimeSpan)GetValue(ValueProperty);

            set => SetValue(ValueProperty, value);
        }

        /// <summary>
        /// Runs only when the coerced value differs from the previous one. The re-split inside is
        /// skipped while UpdateValueFromParts is the one writing Value.
        /// </summary>
        private static void ValueUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tsp = (TimeSpanPicker)d;
            tsp.UpdatePartsFromValue();
        }

        /// <summary>
        /// Turns a negative span into its absolute length, e.g. -01:30:00 becomes 01:30:00, so
        /// every later split works on a non-negative value.
        /// </summary>
        private static object CoerceValueProperty(DependencyObject d, object baseValue)
        {
            var tsp = (TimeSpanPicker)d;
            var newValue = (TimeSpan)baseValue;

            // Fix for negative TimeSpans
            // There is no try-set for TimeSpans
            if (newValue.CompareTo(TimeSpan.Zero) < 0)
                return newValue.Duration();

            return newValue;
        }

        /// <summary>
        /// Toggling AllowDays only re-splits the current Value between Days and Hours; Value itself
        /// is left as it is.
        /// </summary>
        public static readonly DependencyProperty AllowDaysProperty = DependencyProperty.Register(nameof(AllowDays), typeof(bool), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(false, (d, e) => ((TimeSpanPicker)d).OnAllowDaysChanged(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue))));

        public bool AllowDays
        {
            get => Conversions.ToBoolean(GetValue(AllowDaysProperty));

            set => SetValue(AllowDaysProperty, value);
        }

        void OnAllowDaysChanged(bool oldValue, bool newValue) => UpdatePartsFromValue();

        /// <summary>
        /// Whole days, with negative input coerced to 0. Each change rebuilds Value, but Days only
        /// counts toward it when AllowDays is true.
        /// </summary>
        public static readonly DependencyProperty DaysProperty = DependencyProperty.Register(nameof(Days), typeof(int), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(0, DaysChanged, CoerceDays));

        public int Days
        {
            get => Conversions.ToInteger(GetValue(DaysProperty));

            set => SetValue(DaysProperty, value);
        }

        private static void DaysChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tsp = (TimeSpanPicker)d;
            tsp.UpdateValueFromParts();
        }

        private static object CoerceDays(DependencyObject d, object baseValue)
        {
            var tsp = (TimeSpanPicker)d;
            var newValue = Conversions.ToInteger(baseValue);
            if (newValue < 0)
                return 0;
            return newValue;
        }

        /// <summary>
        /// Hours has no upper bound: with AllowDays false it holds the whole span in hours, such as
        /// 26 for one day and two hours.
        /// </summary>
        public static readonly DependencyProperty HoursProperty = DependencyProperty.Register(nameof(Hours), typeof(int), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(0, HoursChanged, CoerceHours));

        public int Hours
        {
            get
            {
                return Conversions.ToInteger(GetValue(HoursProperty));
            }

            set
            {
                SetValue(HoursProperty, value);
            }
        }

        private static void HoursChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tsp = (TimeSpanPicker)d;
            tsp.UpdateValueFromParts();
        }

        private static object CoerceHours(DependencyObject d, object baseValue)
        {
            var tsp = (TimeSpanPicker)d;
            var newValue = Conversions.ToInteger(baseValue);
            if (newValue < 0)
                return 0;
            return newValue;
        }

        public static readonly DependencyProperty MinutesProperty = DependencyProperty.Register(nameof(Minutes), typeof(int), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(0, MinutesChanged, CoerceMinutes));

        public int Minutes
        {
            get
            {
                return Conversions.ToInteger(GetValue(MinutesProperty));
            }

            set
            {
                SetValue(MinutesProperty, value);
            }
        }

        private static void MinutesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tsp = (TimeSpanPicker)d;
            tsp.UpdateValueFromParts();
        }

        /// <summary>
        /// Out-of-range minutes are replaced by 0, not clamped: 75 and -5 both become 0, so that
        /// amount is dropped instead of being carried into hours.
        /// </summary>
        private static object CoerceMinutes(DependencyObject d, object baseValue)
        {
            var tsp = (TimeSpanPicker)d;
            var newValue = Conversions.ToInteger(baseValue);
            if (newValue < 0 | newValue > 59)
                return 0;
            return newValue;
        }

        public static readonly DependencyProperty SecondsProperty = DependencyProperty.Register(nameof(Seconds), typeof(int), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(0, SecondsChanged, CoerceSeconds));

        public int Seconds
        {
            get
            {
                return Conversions.ToInteger(GetValue(SecondsProperty));
            }

            set
            {
                SetValue(SecondsProperty, value);
            }
        }

        private static void SecondsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tsp = (TimeSpanPicker)d;
            tsp.UpdateValueFromParts();
        }

        /// <summary>
        /// Same rule as minutes: only 0 to 59 is kept, anything else is stored as 0.
        /// </summary>
        private static object CoerceSeconds(DependencyObject d, object baseValue)
        {
            var tsp = (TimeSpanPicker)d;
            var newValue = Conversions.ToInteger(baseValue);
            if (newValue < 0 | newValue > 59)
                return 0;
            return newValue;
        }

        #region ButtonSpinner

        /// <summary>
        /// Plain flag, default false, with no change callback, so setting it triggers no
        /// recalculation in this class.
        /// </summary>
        public static readonly DependencyProperty ShowButtonSpinnerProperty = DependencyProperty.Register(nameof(ShowButtonSpinner), typeof(bool), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(false));

        public bool ShowButtonSpinner
        {
            get => Conversions.ToBoolean(GetValue(ShowButtonSpinnerProperty));

            set => SetValue(ShowButtonSpinnerProperty, value);
        }

        #endregion ButtonSpinner

        #region Header Properties
        /// <summary>
        ///     Identifies the Header dependency property.
        /// </summary>
        /// <returns>
        ///     The identifier for the Header dependency property.
        /// </returns>
        public static readonly DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(TimeSpanPicker), new FrameworkPropertyMetadata(null, OnHeaderChanged));

        /// <summary>
        ///     The Header content.
        /// </summary>
        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }

            set
            {
                // GetObjectValue copies a boxed value type so the stored header does not share the
                // box with the caller; reference types pass through unchanged.
                SetValue(HeaderProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Runs for every header change, including a change to null, and keeps HasHeader in step
        /// here because only this class holds its private key.
        /// </summary>
        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TimeSpanPicker)d;
            ctrl.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            ctrl.OnHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Moves logical-tree ownership from the old header to the new one, so the header that
        /// LogicalChildren yields is also the one registered as a logical child. An override should
        /// call this base to keep the two in step.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }

        /// <summary>
        /// Read-only registration: only code holding this private key can set HasHeader, and the
        /// public identifier below is taken from it.
        /// </summary>
        private static readonly DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasHeader), typeof(bool), typeof(TimeSpanPicker), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        public bool HasHeader
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }

            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        /// <summary>
        ///     Identifies the HeaderTemplate dependency property.
        /// </summary>
        /// <returns>
        ///     The identifier for the HeaderTemplate dependency property.
        /// </returns>
        public static readonly DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(TimeSpanPicker), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));

        public DataTemplate HeaderTemplate
        {
            get
            {
                return (DataTemplate)GetValue(HeaderTemplateProperty);
            }

            set
            {
                SetValue(HeaderTemplateProperty, value);
            }
        }

        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TimeSpanPicker)d;
            ctrl.OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook. The static callback forwards the typed old and new templates here so that
        /// derived classes can override it.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        /// <summary>
        ///     Identifies the HeaderTemplateSelector dependency property.
        /// </summary>
        /// <returns>
        ///     The identifier for the HeaderTemplateSelector dependency property.
        /// </returns>
        public static readonly DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(TimeSpanPicker), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

        /// <summary>
        /// TemplateSelector used to select the header template based upon the header value.
        /// </summary>
        public DataTemplateSelector HeaderTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            }

            set
            {
                SetValue(HeaderTemplateSelectorProperty, value);
            }
        }

        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TimeSpanPicker)d;
            ctrl.OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        /// <summary>
        ///     Identifies the HeaderStringFormat dependency property.
        /// </summary>
        /// <returns>
        ///     The identifier for the HeaderStringFormat dependency property.
        /// </returns>
        public static readonly DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(TimeSpanPicker), new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));

        /// <summary>
        /// The format string that used when to create a string representation of the header.
        /// </summary>
        public string HeaderStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(HeaderStringFormatProperty));
            }

            set
            {
                SetValue(HeaderStringFormatProperty, value);
            }
        }

        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TimeSpanPicker)d;
            ctrl.OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for derived classes, reached through the static callback above with both
        /// format strings already converted.
        /// </summary>
        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        #endregion Header Properties

        /// <summary>
        /// Points DefaultStyleKey at this type so WPF looks up the theme style keyed by
        /// TimeSpanPicker to supply the template.
        /// </summary>
        static TimeSpanPicker()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TimeSpanPicker), new FrameworkPropertyMetadata(typeof(TimeSpanPicker)));
        }

        /// <summary>
        /// True while UpdateValueFromParts writes Value, so the ValueUpdated callback it triggers
        /// does not re-split Value into the very parts being read.
        /// </summary>
        private bool _PartUpdating;

        /// <summary>
        /// True while UpdatePartsFromValue writes the parts, so each part's change callback does
        /// not rebuild Value from a half-updated set of parts.
        /// </summary>
        private bool _ValueUpdating;

        /// <summary>
        /// Rebuilds Value from the parts. The TimeSpan constructors carry hours past 23 into days,
        /// e.g. Hours 26, Minutes 5 gives 1.02:05:00. Without AllowDays, Days is ignored, and the
        /// new Value still passes through coercion.
        /// </summary>
        protected void UpdateValueFromParts()
        {
            // Returns while the parts are being written from Value. Otherwise setting Days first
            // would rebuild Value from the new Days plus the old Hours, Minutes and Seconds and
            // overwrite the value being split.
            if (_ValueUpdating)
                return;
            _PartUpdating = true;

            if (AllowDays)
                Value = new TimeSpan(Days, Hours, Minutes, Seconds);
            else
                Value = new TimeSpan(Hours, Minutes, Seconds);

            _PartUpdating = false;
        }

        /// <summary>
        /// Splits Value into the parts. With AllowDays, 1.02:05:30 gives Days 1, Hours 2, Minutes
        /// 5, Seconds 30; without it, Days is zeroed and Hours takes every whole hour, giving 0,
        /// 26, 5, 30.
        /// </summary>
        protected void UpdatePartsFromValue()
        {
            if (_PartUpdating)
                return;
            _ValueUpdating = true;

            if (AllowDays)
            {
                Days = Value.Days;
                Hours = Value.Hours;
            }
            else
            {
                Days = 0;
                // Value is never negative after coercion, so flooring TotalHours gives the count
                // of whole hours with the leftover minutes and seconds dropped.
                Hours = (int)Math.Floor(Value.TotalHours);
            }

            // Minutes and seconds come out the same in both modes and are already within 0 to 59,
            // so their coercion leaves them unchanged.
            Minutes = Value.Minutes;
            Seconds = Value.Seconds;

            _ValueUpdating = false;
        }
    }
}
