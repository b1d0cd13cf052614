/*
 * Maps a ChartCrosshairsMode to a bool for two-way binding, such as to a toggle, where only mode X
 * reads as checked.
 */
using System;
using System.Globalization;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Converters;

public class ChartCrosshairsBooleanConverter : MarkupExtensionConverter<ChartCrosshairsBooleanConverter>
{
    public ChartCrosshairsBooleanConverter() : base()
    {
    }

    public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        // Any mode other than X, and any non-mode value, falls through and is returned unchanged
        // rather than as false.
        if (value is ChartCrosshairsMode)
        {
            var crosshairsMode = (ChartCrosshairsMode)value;

            if (crosshairsMode == ChartCrosshairsMode.X)
            {
                return true;
            }
        }

        return value;
    }

    public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
        if (value is bool)
        {
            // Unchecked maps to None, so a mode set before the round trip other than X or None is
            // not restored.
            return (bool)value ? ChartCrosshairsMode.X : ChartCrosshairsMode.None;
        }

        return value;
    }
}
