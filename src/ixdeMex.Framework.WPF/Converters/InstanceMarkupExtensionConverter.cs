/*
 * Base for converters that are also markup extensions. ProvideValue returns a new T on each call,
 * so XAML can use the converter inline without declaring it as a resource. ConvertBack throws
 * NotSupportedException unless a subclass overrides it.
 */
#region using

using System;
using System.Windows.Data;
using System.Windows.Markup;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Instance Converter
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public abstract class InstanceMarkupExtensionConverter<T> : MarkupExtension, IValueConverter where T : class, new()
    {

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            return new T();
        }

        #region IValueConverter Members

        public abstract object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture);

        public virtual object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
