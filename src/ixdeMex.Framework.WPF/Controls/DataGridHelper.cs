/*
 * Static helpers that carry values and styles from a data grid column onto the element it
 * generates. SyncColumnProperty mirrors a column property onto the content only when the column
 * holds more than the property default. The style methods assign a style only when one is
 * supplied.
 */
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    public sealed class DataGridHelper
    {
        private static readonly Thickness _DefaultCellMargin = new Thickness(left: 3.0d, top: 5.0d, right: 3.0d, bottom: 5.0d);

        private DataGridHelper()
        {
        }

        public static Thickness DefaultCellMargin => _DefaultCellMargin;

        public static bool IsDefaultValue(DependencyObject d, DependencyProperty dp)
        {
            ValueSource b = DependencyPropertyHelper.GetValueSource(d, dp);
            // Default means no local, style, template or inherited value supplies the property;
            // animation and coercion do not change BaseValueSource.
            return b.BaseValueSource == BaseValueSource.Default;
        }

        public static void SyncColumnProperty(DependencyObject column, DependencyObject content, DependencyProperty contentProperty, DependencyProperty columnProperty)
        {
            if (IsDefaultValue(column, columnProperty))
            {
                // Clearing instead of writing the default lets the content's own style or
                // inheritance supply the value.
                content.ClearValue(contentProperty);
                return;
            }

            content.SetValue(contentProperty, column.GetValue(columnProperty));
        }

        public static void ApplyReadOnlyStyle(FrameworkElement el, Style readOnlyStyle)
        {
            if (readOnlyStyle is object)
            {
                el.Style = readOnlyStyle;
            }
        }

        public static void ApplyEditStyle(FrameworkElement el, Style editStyle, Style readOnlyStyle = null)
        {
            // The edit style wins, and the read-only style is the fallback; when both are null the
            // element keeps its current style.
            if (editStyle is object)
            {
                el.Style = editStyle;
            }
            else if (readOnlyStyle is object)
            {
                el.Style = readOnlyStyle;
            }
        }
    }
}
