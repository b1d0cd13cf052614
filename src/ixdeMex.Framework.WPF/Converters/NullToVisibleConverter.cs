/*
 * Shows an element only when the bound value is null or an empty string, and collapses it
 * otherwise.
 */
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
    /// <summary>Inverts null value to <see cref="System.Windows.Visibility"/> value.</summary>
    public class NullToVisibleConverter : MarkupExtensionConverter<NullToVisibleConverter>
    {
        #region "Constructors"
        /// <summary>Constructor.</summary>
        public NullToVisibleConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // An empty string is treated as null, so "" gives Visible, while a single space is
            // non-null and gives Collapsed.
            if (value is string && Conversions.ToString(value) == string.Empty)
                value = null;
            return (value != null) ? Visibility.Collapsed : Visibility.Visible;
        }

        #endregion

    }

}
