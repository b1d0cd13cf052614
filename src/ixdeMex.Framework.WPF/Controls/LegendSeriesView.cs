using ixdeMex.Framework.Core.Charting;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class LegendSeriesView : ContentPresenter
    {      

        /// <summary>
        /// The series property
        /// </summary>
        public static readonly DependencyProperty SeriesProperty = DependencyProperty.Register("Series", typeof(ISeries), typeof(LegendSeriesView), new FrameworkPropertyMetadata(null, OnSeriesChanged));

        /// <summary>
        /// Gets or sets the series.
        /// </summary>
        /// <value>
        /// The series.
        /// </value>
        public ISeries Series
        {
            get
            {
                return (ISeries)GetValue(SeriesProperty);
            }
            set
            {
                SetValue(SeriesProperty, value);
            }
        }


        /// <summary>
        /// Called when [series changed].
        /// </summary>
        /// <param name="d">The d.</param>
        /// <param name="e">The <see cref="DependencyPropertyChangedEventArgs"/> instance containing the event data.</param>
        private static void OnSeriesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((LegendSeriesView)d).OnSeriesChanged((ISeries)e.OldValue, (ISeries)e.NewValue);
        }


        /// <summary>
        /// Called when [series changed].
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnSeriesChanged(ISeries oldValue, ISeries newValue)
        {
        }

    }
}
