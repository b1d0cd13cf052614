/*
 * Shows one value of a chart data point as the label's content, taking the point's X, its Y or its
 * attached data according to ValueType. Each of the five dependency properties has a change
 * callback that calls UpdateContent, so the content is rebuilt whenever any input changes,
 * whatever order they are set in. Numeric values use a date format when CustomFormatter is set and
 * the matching axis is a DateTimeAxis. Otherwise they use the series' own X or Y formatter, and
 * failing that the plain ToString.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents a control that displays the content of a seriesDataPoint.
    /// </summary>
    public class SeriesPointLabel : Label
    {
        /// <summary>
        /// Identifies the <see cref="Series" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty SeriesProperty = DependencyProperty.Register(nameof(Series), typeof(ISeries), typeof(SeriesPointLabel), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesPointLabel)d).OnSeriesChanged((ISeries)e.OldValue, (ISeries)e.NewValue)));

        /// <summary>
        /// Identifies the <see cref="Point" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty PointProperty = DependencyProperty.Register(nameof(Point), typeof(DataPoint?), typeof(SeriesPointLabel), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesPointLabel)d).OnPointChanged((DataPoint?)e.OldValue, (DataPoint?)e.NewValue)));

        /// <summary>
        /// Identifies the <see cref="ValueType" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty ValueTypeProperty = DependencyProperty.Register(nameof(ValueType), typeof(SeriesDataPointValueType), typeof(SeriesPointLabel), new FrameworkPropertyMetadata(SeriesDataPointValueType.XValue, (d, e) => ((SeriesPointLabel)d).OnValueTypeChanged((SeriesDataPointValueType)e.OldValue, (SeriesDataPointValueType)e.NewValue)));

        /// <summary>
        /// Identifies the <see cref="CustomFormatter" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty CustomFormatterProperty = DependencyProperty.Register(nameof(CustomFormatter), typeof(string), typeof(SeriesPointLabel), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesPointLabel)d).OnCustomFormatterChanged((string)e.OldValue, (string)e.NewValue)));

        /// <summary>
        /// Identifies the <see cref="DataPath" /> dependency property.
        /// </summary>
        public static readonly DependencyProperty DataPathProperty = DependencyProperty.Register(nameof(DataPath), typeof(string), typeof(SeriesPointLabel), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesPointLabel)d).OnDataPathChanged((string)e.OldValue, (string)e.NewValue)));

        static SeriesPointLabel()
        {
            // Overriding the default style key makes WPF look up a theme style keyed to
            // SeriesPointLabel rather than reusing the style of Label.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(SeriesPointLabel), new FrameworkPropertyMetadata(typeof(SeriesPointLabel)));
        }

        /// <summary>
        /// Gets / sets the series.
        /// </summary>
        public ISeries Series
        {
            get { return (ISeries)GetValue(SeriesProperty); }
            set { SetValue(SeriesProperty, value); }
        }

        private void OnSeriesChanged(ISeries oldValue, ISeries newValue)
        {
            UpdateContent();
        }

        /// <summary>
        /// Gets / sets the data point.
        /// </summary>
        public DataPoint? Point
        {
            get { return (DataPoint?)GetValue(PointProperty); }
            set { SetValue(PointProperty, value); }
        }

        private void OnPointChanged(DataPoint? oldValue, DataPoint? newValue)
        {
            UpdateContent();
        }

        /// <summary>
        /// Gets / sets the value type.
        /// </summary>
        public SeriesDataPointValueType ValueType
        {
            get { return (SeriesDataPointValueType)GetValue(ValueTypeProperty); }
            set { SetValue(ValueTypeProperty, value); }
        }

        private void OnValueTypeChanged(SeriesDataPointValueType oldValue, SeriesDataPointValueType newValue)
        {
            UpdateContent();
        }

        /// <summary>
        /// Gets / sets the custom formatter used to format values.
        /// </summary>
        public string CustomFormatter
        {
            get { return (string)GetValue(CustomFormatterProperty); }
            set { SetValue(CustomFormatterProperty, value); }
        }

        private void OnCustomFormatterChanged(string oldValue, string newValue)
        {
            UpdateContent();
        }

        /// <summary>
        /// Data path to follow in DataField when <see cref="ValueType"/> is <see cref="SeriesDataPointValueType.Data"/>.
        /// </summary>
        public string DataPath
        {
            get { return (string)GetValue(DataPathProperty); }
            set { SetValue(DataPathProperty, value); }
        }

        private void OnDataPathChanged(string oldValue, string newValue)
        {
            UpdateContent();
        }

        private void UpdateContent()
        {
            // Point is a nullable DataPoint, so clearing either Series or Point empties the label
            // instead of leaving text from an earlier point.
            if (Series == null || !Point.HasValue)
            {
                Content = null;
                return;
            }

            // Only the three listed ValueType members are handled; any other value leaves the
            // previous Content in place.
            switch (ValueType)
            {
                case SeriesDataPointValueType.XValue:
                    // The formatter is built again on every update, so it always reflects the
                    // current CustomFormatter, Series and ValueType.
                    Content = GetValueFormatter()(Point.Value.X);
                    break;
                case SeriesDataPointValueType.YValue:
                    Content = GetValueFormatter()(Point.Value.Y);
                    break;
                case SeriesDataPointValueType.Data:
                    Content = GetDataFormatter()(Point.Value.Data);
                    break;
            }
        }

        private Func<double, string> GetValueFormatter()
        {
            // Here CustomFormatter changes only numbers on a DateTimeAxis. For any other axis it
            // is skipped, and the series formatter or ToString is used instead.
            if (CustomFormatter != null)
            {
                if (Series is IXYAxisSeries ts)
                {
                    if (ValueType == SeriesDataPointValueType.XValue && ts.XAxis is DateTimeAxis ||
                        ValueType == SeriesDataPointValueType.YValue && ts.YAxis is DateTimeAxis)
                    {
                        // The number is read as DateTime ticks. Math.Round rounds to even by
                        // default, so 2.5 gives 2 ticks and 3.5 gives 4. The checked cast throws
                        // OverflowException outside the long range, and DateTime rejects negative
                        // tick counts.
                        return x => new DateTime(checked((long)Math.Round(x))).ToString(CustomFormatter);
                    }
                }
            }

            // The empty property pattern matches only a non-null formatter. XValue selects
            // XFormatter, and every other ValueType selects YFormatter; this method is reached
            // only for X and Y values.
            if (Series is IDataPointSeries dps && (ValueType == SeriesDataPointValueType.XValue ? dps.XFormatter : dps.YFormatter) is {} formatter)
            {
                return formatter;
            }

            // The fallback is double.ToString, which uses the current culture, so 1.5 may show as
            // "1,5" in some locales.
            return x => x.ToString();
        }

        private Func<object, string> GetDataFormatter()
        {
            return x =>
            {
                // DataPath is looked up as a single property name on the runtime type of the data
                // object through reflection. A null data object skips this lookup and is formatted
                // directly.
                if (x != null && !string.IsNullOrEmpty(DataPath))
                {
                    x = x.GetType().GetProperty(DataPath).GetValue(x);
                }

                // CustomFormatter applies only when the resolved value is a DateTime. Other values
                // use their own ToString, and a null value stays null, which leaves the label
                // empty.
                if (x is DateTime ts && CustomFormatter != null)
                    return ts.ToString(CustomFormatter);

                return x?.ToString();
            };
        }
    }
}
