/*
 * Shows an element when the bound value is non-null. Otherwise it collapses the element, or hides
 * it when the parameter is "hidden" in any letter case.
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
    /// <summary>Converts a value to a <see cref="System.Windows.Visibility"/> value. The element is hidden if the value is null.</summary>
    public class VisibleIfNotNullConverter : MarkupExtensionConverter<VisibleIfNotNullConverter>
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public VisibleIfNotNullConverter() : base()
        {
        }
        #endregion

        #region "Converter"

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only null counts as empty here, so an empty string still gives Visible, whereas
            // NullToCollapsedConverter treats "" as null.
            if (value == null)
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
