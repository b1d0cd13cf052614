using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Globalization;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>Converts a value to a <see cref="System.Windows.Visibility"/> value. If the value is null or an empty string, collapse the element.</summary>
    public class NullToCollapsedConverter : MarkupExtensionConverter<NullToCollapsedConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public NullToCollapsedConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // An empty string is treated the same as null. A whitespace-only string still counts
            // as a value.
            if (value is string && Conversions.ToString(value) == string.Empty)
                value = null;
            // There is no parameter option here, so a hidden element is always Collapsed.
            return (value == null) ? Visibility.Collapsed : Visibility.Visible;
        }

        #endregion

    }

}
