/*
 * Shows the element only when the bound value equals ConverterParameter by object.Equals; a boxed
 * int 1 and the string "1" are not equal, which gives Collapsed.
 */
#region using

using System;
using System.Windows;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Visibility If Equal To Param Converter
    /// </summary>
    public class VisibleIfEqualToParamConverter : MarkupExtensionConverter<VisibleIfEqualToParamConverter>
    {
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return !(object.Equals(value, parameter)) ? Visibility.Collapsed : Visibility.Visible;
        }
    }
}
