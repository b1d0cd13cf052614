/*
 * A one-way converter that turns an alternation index into a z-index that falls as the index
 * rises.
 */
using System;
using System.Windows.Markup;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using ixdeMex.Framework.WPF.Converters;
using System.Globalization;
using System.Windows.Data;
using System.Windows;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>Inverts the alternation index into a z-index. This tries to keep the row background below its children.</summary>
    public class InverseAlternationZIndexConverter : IValueConverter
    {

        #region "Constructor"
        /// <summary>Constructor.</summary>
        public InverseAlternationZIndexConverter() : base()
        {
        }
        #endregion

        #region "IValueConverter Members"

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Index 0 gives int.MaxValue and index 2 gives int.MaxValue − 2. A negative input
            // overflows in the checked context and throws OverflowException.
            return checked(int.MaxValue - Conversions.ToInteger(value));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        #endregion

    }

}
