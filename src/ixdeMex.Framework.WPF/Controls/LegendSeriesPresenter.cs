/*
 * Shows a list of series as legend entries. Each item that is not already a LegendSeriesView gets
 * a new LegendSeriesView container whose Series property is bound to the item itself. That binding
 * is removed when the container is cleared, and items that are already LegendSeriesView instances
 * serve as their own containers.
 */
using ixdeMex.Framework.Core.Charting;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    public class LegendSeriesPresenter : ItemsControl
    {

        public LegendSeriesPresenter()
        {
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new LegendSeriesView();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is LegendSeriesView;
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
            // A Binding with a Source and no Path yields the source object itself, so Series
            // becomes the item. GetObjectValue only makes a difference for boxed value types.
            BindingOperations.SetBinding(element, LegendSeriesView.SeriesProperty, new Binding() { Source = RuntimeHelpers.GetObjectValue(item) });
        }

        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
            // Clearing the binding drops the container's reference to the series, so a reused
            // container does not keep showing the old one.
            BindingOperations.ClearBinding(element, LegendSeriesView.SeriesProperty);
        }

    }

}
