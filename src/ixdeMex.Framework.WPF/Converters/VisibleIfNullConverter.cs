/*
 * Shows an element only when the bound value is null. Any non-null value, even an empty string,
 * collapses the element, or hides it when the parameter is "hidden".
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using ixdeMex.Framework.Core;
using System.Globalization;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>Converts a value to a <see cref="System.Windows.Visibility"/> value. If the value is not null, hide the element.</summary>
    public class VisibleIfNullConverter : MarkupExtensionConverter<VisibleIfNullConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public VisibleIfNullConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The expression "is object" is true for every non-null value, so this test is the
            // reverse of a null check.
            if (value is object)
                return GetCollapsedState(parameter);
            return Visibility.Visible;
        }

        protected Visibility GetCollapsedState(object parameter)
        {
            // Hidden keeps the element's layout space and Collapsed frees it; any other parameter,
            // including null, gives Collapsed.
            return (parameter is string && Conversions.ToString(parameter).ToLower() == "hidden") ? Visibility.Hidden : Visibility.Collapsed;
        }

        #endregion

    }

}
