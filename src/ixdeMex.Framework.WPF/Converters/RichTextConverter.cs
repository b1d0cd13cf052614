/*
 * Turns a rich-text string into its plain text by loading it into a RichTextBox and reading back
 * the trimmed Text.
 */
using System;
using System.Globalization;
using Controls = ixdeMex.Framework.WPF.Controls;

namespace ixdeMex.Framework.WPF.Converters;

public class RichTextConverter : MarkupExtensionConverter<RichTextConverter>
{
    /// <summary>
    /// This single control is static, so it is shared by every converter instance, and each
    /// conversion overwrites what the last one loaded.
    /// </summary>
    private static readonly Controls.RichTextBox _RichTextBox = new();

    public RichTextConverter() : base()
    {
    }

    public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        if (value is string)
        {
            _RichTextBox.RichText = ((string)value);
            // Returns null when Text is null.
            return _RichTextBox.Text?.Trim();
        }

        return value;
    }
}
