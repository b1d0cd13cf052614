/*
 * Applies a format string given as the binding parameter to the bound value, and falls back to the
 * raw value on any failure.
 */
using System;
using System.Globalization;
using ixdeMex.Framework.Core.Utilities;

namespace ixdeMex.Framework.WPF.Converters;

public class StringFormatConverter : MarkupExtensionConverter<StringFormatConverter>
{
    public StringFormatConverter() : base()
    {
    }

    public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        if (parameter is string format && !string.IsNullOrEmpty(format))
        {
            // The parameter is passed through GetEffectiveStringFormat before use, so the string
            // that reaches string.Format may differ from the one written in markup.
            format = StringHelper.GetEffectiveStringFormat(format);

            try
            {
                // The value is the only argument, so the format can reference only index {0}.
                return string.Format(format, value);
            }
            catch (Exception ex)
            {
            }
        }

        return value;
    }
}
