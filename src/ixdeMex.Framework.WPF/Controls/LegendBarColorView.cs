/*
 * Lists legend entries by wrapping each item in a LegendBarColorViewItem container. When an item
 * implements ILegendBarColorItem, its color, turned into a brush, and its label are copied onto
 * that container. Items that are already LegendBarColorViewItem are used as they are, and the
 * default style key points at this type.
 */
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Charting;

namespace ixdeMex.Framework.WPF.Controls
{
    public class LegendBarColorView : ItemsControl
    {
        public LegendBarColorView()
        {
        }

        static LegendBarColorView()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(LegendBarColorView), (PropertyMetadata)new FrameworkPropertyMetadata((object)typeof(LegendBarColorView)));
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return (DependencyObject)new LegendBarColorViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is LegendBarColorViewItem;
        }

        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
            // The direct cast holds here because both container paths shown produce a
            // LegendBarColorViewItem.
            LegendBarColorViewItem legendBarColorViewItem = (LegendBarColorViewItem)element;
            // Items that do not implement ILegendBarColorItem keep whatever content the base
            // preparation gave the container, and no color is set.
            if (item is ILegendBarColorItem legendBarColorItem)
            {
                legendBarColorViewItem.Color = legendBarColorItem.Color.ToWindowsBrush();
                legendBarColorViewItem.Content = (object)legendBarColorItem.Label;
            }
        }
    }
}
