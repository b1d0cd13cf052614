/*
 * Links a framework Slider to a sequence of dates, so that each slider position from 1 up to the
 * number of dates stands for one date. OnAttached fixes Minimum at 1 and binds Maximum to the date
 * count. It binds the slider's FinalValue two-way to SelectedDate and binds ValueLabel to the live
 * Value. A single nested converter serves both date bindings. It holds the behavior and reads
 * Dates on every call, so it works against whatever sequence is current, and its bool parameter
 * picks the direction each binding maps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Interactivity
{
	public class DateSliderBehavior : Behavior<Slider>
    {
        /// <summary>
        /// Maps between a date and its 1-based position in the owning behavior's Dates. Convert
        /// maps a date to a position unless the parameter is a bool equal to Invert; in that case
        /// it maps a position to a date. ConvertBack makes the opposite choice.
        /// </summary>
        private class DateIndexConverter : System.Windows.Data.IValueConverter
        {
            private static bool _Invert;
			/// <summary>
			/// Set to true by the static constructor. OnAttached passes its value as the ValueLabel
			/// binding's parameter, and both conversion methods compare against it.
			/// </summary>
			public static bool Invert
			{
				get
				{
					return _Invert;
				}
				set
				{
					_Invert = value;
				}
			}

			private readonly DateSliderBehavior _Behavior;
			/// <summary>
			/// Every conversion reads the behavior's Dates, so a null behavior is rejected here
			/// rather than at the first conversion.
			/// </summary>
			public DateIndexConverter(DateSliderBehavior behavior)
            {
                if ((object)behavior == null)
                {
                    throw new ArgumentNullException(nameof(behavior));
                }

                _Behavior = behavior;
            }


            static DateIndexConverter()
            {
                Invert = true;
            }

            public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                object result;

                if (parameter is bool && Conversions.ToBoolean(parameter) == Invert)
                {
                    result = IndexToDate(RuntimeHelpers.GetObjectValue(value));
                }
                else
                {
                    result = DateToIndex(RuntimeHelpers.GetObjectValue(value));
                }

                return result;
            }

            public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
            {
                object result;

                if (parameter is bool && Conversions.ToBoolean(parameter) == Invert)
                {
                    result = DateToIndex(RuntimeHelpers.GetObjectValue(value));
                }
                else
                {
                    result = IndexToDate(RuntimeHelpers.GetObjectValue(value));
                }

                return result;
            }

            /// <summary>
            /// Returns the 1-based position of the first matching date, or 0 when value or Dates is
            /// null or nothing matches; 0 is below Minimum, so it names no date. Example: with
            /// Dates {1 Mar, 5 Mar, 9 Mar} and value 5 Mar, the match is found at position 1 and 2
            /// is returned. DateTime.Compare compares ticks, so the same day at another time of day
            /// does not match.
            /// </summary>
            private int DateToIndex(object value)
            {
                var dates = _Behavior.Dates;

                if (value != null && dates != null)
                {
                    var date = Conversions.ToDate(value);

                    int position = 0;
                    foreach (DateTime d in dates)
                    {
                        if (DateTime.Compare(d, date) == 0)
                        {
                            return checked(position + 1);
                        }
                        position = checked(position + 1);
                    }
                }

                return 0;
            }

            private DateTime? IndexToDate(object value)
            {
                var dates = _Behavior.Dates;
                // The slider's number is converted to an integer and shifted down by one, so Value
                // 1 selects the first date; checked makes an overflow throw instead of wrap.
                int index = checked(Conversions.ToInteger(value) - 1);

                // Count() walks the sequence once and the loop walks it again, so the result
                // relies on Dates giving the same items on both passes. A negative index passes
                // this test but matches no position, so Value 0 gives null. Example: with three
                // dates, Value 3 gives index 2 and the third date, and Value 4 gives index 3 and
                // null.
                if (dates != null && index < dates.Count())
                {
                    int position = 0;
                    foreach (var d in dates)
                    {
                        if (position == index)
                        {
                            return d;
                        }
                        position = checked(position + 1);
                    }
                }

                return null;
            }
        }

		static DateSliderBehavior()
        {
            DatesProperty = global::System.Windows.DependencyProperty.Register("Dates", typeof(global::System.Collections.Generic.IEnumerable<global::System.DateTime>), typeof(DateSliderBehavior), new global::System.Windows.PropertyMetadata((global::System.Collections.Generic.IEnumerable<global::System.DateTime>)null, new global::System.Windows.PropertyChangedCallback((d, e) => ((DateSliderBehavior)d).OnDatesChanged((global::System.Collections.Generic.IEnumerable<global::System.DateTime>)e.OldValue, (global::System.Collections.Generic.IEnumerable<global::System.DateTime>)e.NewValue))));
            // SelectedDate binds two-way by default, so a plain binding in markup both drives the
            // slider and receives the date the user picks.
            SelectedDateProperty = global::System.Windows.DependencyProperty.Register("SelectedDate", typeof(global::System.Nullable<global::System.DateTime>), typeof(DateSliderBehavior), new global::System.Windows.FrameworkPropertyMetadata((global::System.Nullable<global::System.DateTime>)null, new global::System.Windows.PropertyChangedCallback((d, e) => ((DateSliderBehavior)d).OnSelectedDateChanged((global::System.Nullable<global::System.DateTime>)e.OldValue, (global::System.Nullable<global::System.DateTime>)e.NewValue))) { BindsTwoWayByDefault = true });
		}

		public static readonly global::System.Windows.DependencyProperty DatesProperty;
		public global::System.Collections.Generic.IEnumerable<global::System.DateTime> Dates
		{
			get
			{
				return (global::System.Collections.Generic.IEnumerable<global::System.DateTime>)this.GetValue(DatesProperty);
			}
			set
			{
				this.SetValue(DatesProperty, (object)value);
			}
		}
		private void OnDatesChanged(System.Collections.Generic.IEnumerable<System.DateTime> oldValue, System.Collections.Generic.IEnumerable<System.DateTime> newValue)
		{}
		
		public static readonly global::System.Windows.DependencyProperty SelectedDateProperty;
		public global::System.Nullable<global::System.DateTime> SelectedDate
		{
			get
			{
				return (global::System.Nullable<global::System.DateTime>)this.GetValue(SelectedDateProperty);
			}
			set
			{
				this.SetValue(SelectedDateProperty, (object)value);
			}
		}
		private void OnSelectedDateChanged(global::System.Nullable<global::System.DateTime> oldValue, global::System.Nullable<global::System.DateTime> newValue)
		{}

		protected override void OnAttached()
        {
            base.OnAttached();

            var converter = new DateIndexConverter(this);

            // Minimum 1 matches the 1-based indexing; with an empty or null Dates, Maximum becomes
            // 0 or unset and no date maps. Count() counts any sequence, arrays and queries too,
            // but a later change inside the same collection does not update Maximum.
            AssociatedObject.Minimum = 1.0;
            AssociatedObject.SetBinding(global::System.Windows.Controls.Primitives.RangeBase.MaximumProperty, new global::System.Windows.Data.Binding("Dates") { Source = this, Converter = new ixdeMex.Framework.WPF.Converters.DelegateConverter<IEnumerable<DateTime>>(x => (double)x.Count()) });
            // With no ConverterParameter, SelectedDate reaches FinalValue through DateToIndex, and
            // a changed FinalValue comes back through IndexToDate. A FinalValue that matches no
            // date writes null into SelectedDate.
            AssociatedObject.SetBinding(Slider.FinalValueProperty, new global::System.Windows.Data.Binding("SelectedDate") { Source = this, Mode = global::System.Windows.Data.BindingMode.TwoWay, Converter = converter });
            // Reads the slider's own Value one way, with Invert as the parameter, so the label
            // shows the date at the current position (or null beyond either end) while the thumb
            // moves.
            AssociatedObject.SetBinding(Slider.ValueLabelProperty, new global::System.Windows.Data.Binding("Value") { Source = AssociatedObject, Converter = converter, ConverterParameter = DateIndexConverter.Invert });
        }

        protected override void OnDetaching()
        {
			base.OnDetaching();
		}
    }
}
