/*
 * Lays out the visible ChartView children left to right so that their plot panels get equal
 * widths, while each chart keeps the width it needs outside its Panel. Measure runs two passes.
 * The first records each chart's width outside its Panel and counts the visible charts, and the
 * second re-measures each chart at its share. Arrange reuses the stored totals, so it depends on a
 * prior measure pass, and it gives every chart the full height.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents a panel that arranges child ChartView controls side by side.
    /// </summary>
    /// <remarks>The available width, less the space each chart needs outside its plot panel, is shared
    /// equally between the charts. Only visible ChartView controls are included in the layout calculations.</remarks>
    public class ChartViewCollectionPanel : Panel
    {
        /// <summary>
        /// Written by MeasureOverride and read by ArrangeOverride. Both count only the ChartView
        /// children that are not collapsed.
        /// </summary>
        private int _chartCount = 0;
        private double _nonChartArea = 0;

        /// <summary>
        /// Identifies the Orientation dependency property.
        /// </summary>
        public static System.Windows.DependencyProperty OrientationProperty = System.Windows.Controls.StackPanel.OrientationProperty.AddOwner(typeof(ChartViewCollectionPanel), new System.Windows.FrameworkPropertyMetadata(System.Windows.Controls.Orientation.Horizontal, (d, e) => ((ChartViewCollectionPanel)d).OnOrientationChanged((System.Windows.Controls.Orientation)e.OldValue, (System.Windows.Controls.Orientation)e.NewValue)));

        public ChartViewCollectionPanel()
        {
        }

        public Orientation Orientation
        {
            get
            {
                return (Orientation)GetValue(OrientationProperty);
            }
            set
            {
                SetValue(OrientationProperty, value);
            }
        }

        protected virtual void OnOrientationChanged(Orientation oldOrientation, Orientation newOrientation)
        {
        }

        protected override Size MeasureOverride(Size availableSize)
        {
            var output = new Size();
            // Hidden charts still take space; only Collapsed ones are excluded. The query is lazy
            // and is re-evaluated by each loop that enumerates it.
            var chartViews = InternalChildren.OfType<ChartView>().Where(x => x.Visibility != Visibility.Collapsed);

            _chartCount = 0;
            _nonChartArea = 0.0d;

            foreach (var chartView in chartViews)
            {
                chartView.Measure(availableSize);
                _nonChartArea += chartView.DesiredSize.Width - chartView.Panel.DesiredSize.Width;
                _chartCount += 1;
            }

            // Example: with 900 available and two charts needing 100 and 200 outside their panels,
            // the non-chart area is 300 and each panel gets 300. The charts are then measured at
            // 400 and 500, which fills the 900.
            var width = (availableSize.Width - _nonChartArea) / _chartCount;
            foreach (var chartView in chartViews)
            {
                var chartViewWidth = Math.Max(0.0d, chartView.DesiredSize.Width - chartView.Panel.DesiredSize.Width + width);
                chartView.Measure(new Size(chartViewWidth, availableSize.Height));
            }

            // Measure cannot return an infinite size, so an unbounded dimension takes output's
            // value, which stays zero.
            if (double.IsInfinity(availableSize.Width))
            {
                availableSize.Width = output.Width;
            }

            if (double.IsInfinity(availableSize.Height))
            {
                availableSize.Height = output.Height;
            }

            return availableSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            var chartViews = InternalChildren.OfType<ChartView>().Where(x => x.Visibility != Visibility.Collapsed);

            // Recomputed from the final width instead of the measured one, so all panels grow or
            // shrink together when the arrange size differs.
            var width = (finalSize.Width - _nonChartArea) / _chartCount;
            var location = 0.0d;
            foreach (var chartView in chartViews)
            {
                var r = new Rect();
                // When the outside widths exceed the available width, the share is negative; the
                // clamp keeps each chart's width at 0 or more.
                var chartWidth = Math.Max(0.0d, chartView.DesiredSize.Width - chartView.Panel.DesiredSize.Width + width);
                r.X = location;
                r.Height = finalSize.Height;
                r.Width = chartWidth;
                location += chartWidth;
                chartView.Arrange(r);
            }

            return finalSize;
        }
    }
}
