using System;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Wraps a pair of delegates as a two-way converter; values of any other type pass through
    /// unchanged in either direction.
    /// </summary>
    public class DelegateConverter<TFrom, TTo> : IValueConverter
    {
        #region IValueConverter Implementation

        private readonly Func<TFrom, TTo> _FromConverter;
        private readonly Func<TTo, TFrom> _ToConverter;

        #region Constructors

        public DelegateConverter(Func<TFrom, TTo> fromConverter, Func<TTo, TFrom> toConverter)
        {
            // Both delegates are checked here, so neither convert method needs its own null
            // checks.
            if (fromConverter == null)
                throw new ArgumentNullException("fromConverter");
            if (toConverter == null)
                throw new ArgumentNullException("toConverter");
            _FromConverter = fromConverter;
            _ToConverter = toConverter;
        }

        #endregion Constructors

        /// <summary>
        /// Modifies the source data before passing it to the target for display in the UI.
        /// </summary>
        /// <param name="value">The source data being passed to the target.</param>
        /// <param name="targetType">The <see cref="Type"/> of data expected by the target dependency property.</param>
        /// <param name="parameter">	An optional parameter to be used in the converter logic.</param>
        /// <param name="culture">The culture of the conversion.</param>
        /// <returns>
        ///     The value to be passed to the target dependency property.
        /// </returns>
        #pragma warning disable IDE0060
        public object Convert ( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            // For a reference type, `is` is false for null, so null is passed through and never
            // reaches the delegate.
            if (value is TFrom)
                return _FromConverter((TFrom)value);
            return value;
        }

        /// <summary>
        /// Converts a value.
        /// </summary>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>
        /// A converted value. If the method returns null, the valid null value is used.
        /// </returns>
        #pragma warning disable IDE0060
        public object ConvertBack ( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if (value is TTo)
                return _ToConverter((TTo)value);
            return value;
        }
        #endregion IValueConverter Implementation
    }
    /// <summary>
    /// A one-way variant: ConvertBack always throws NotSupportedException.
    /// </summary>
    public class DelegateConverter<TFrom> : IValueConverter
    {
        private readonly Func<TFrom, object> _FromConverter;

        #region Constructors

        public DelegateConverter(Func<TFrom, object> converter)
        {
            if (converter == null)
                throw new ArgumentNullException("converter");
            _FromConverter = converter;
        }

        #endregion
        #region IValueConverter Implementation

        /// <summary>
        /// Modifies the source data before passing it to the target for display in the UI.
        /// </summary>
        /// <param name="value">The source data being passed to the target.</param>
        /// <param name="targetType">The <see cref="Type"/> of data expected by the target dependency property.</param>
        /// <param name="parameter">	An optional parameter to be used in the converter logic.</param>
        /// <param name="culture">The culture of the conversion.</param>
        /// <returns>
        ///     The value to be passed to the target dependency property.
        /// </returns>
        #pragma warning disable IDE0060
        public object Convert ( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if (value is TFrom)
                return _FromConverter((TFrom)value);
            return value;
        }
        #endregion
        public object ConvertBack ( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }
}
