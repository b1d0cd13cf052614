/*
 * Chooses a legend entry template by series type. Items that implement ILineSeries get
 * LineSeriesTemplate, and every other item gets null.
 */
using ixdeMex.Framework.Core.Charting;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class LegendSeriesTemplateSelector : DataTemplateSelector
    {

        private DataTemplate _LineSeriesTemplate;

        public LegendSeriesTemplateSelector()
        {
        }

        public DataTemplate LineSeriesTemplate
        {
            get
            {
                return _LineSeriesTemplate;
            }
            set
            {
                _LineSeriesTemplate = value;
            }
        }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item is ILineSeries)
            {
                // This returns whatever was assigned, which is null if the property was never set.
                return LineSeriesTemplate;
            }
            else
            {
                // Returning null leaves the choice of template to WPF's default lookup for the
                // container.
                return null;
            }
        }

    }

}
