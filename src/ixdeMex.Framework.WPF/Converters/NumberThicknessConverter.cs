/*
 * A one-way converter that builds a WPF Thickness from a number, putting the value on the side
 * chosen by the Side property and zero on the others. Side defaults to Left and can be set where
 * the converter is declared. All, or any value outside the enum, puts the number on all four
 * sides.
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
    /// <summary>
    /// Takes a number and converts it to a <see cref="Thickness"/> object.
    /// </summary>
    public class NumberThicknessConverter : IValueConverter
    {
        /// <summary>
        /// Determines if the thickness should apply to all sides or a single side.
        /// </summary>
        public enum ThicknessSide
        {
            Left,
            Top,
            Right,
            Bottom,
            /// <summary>
            /// The default branch in Convert also handles any value outside the listed members.
            /// </summary>
            All
        }

        /// <summary>Thickness side property.</summary>
        private ThicknessSide _Side;

        #region Constructor(s)

        /// <summary>Constructor.</summary>
        public NumberThicknessConverter() : base()
        {
            // Because Left is the default, an instance whose Side is never set pads only the left
            // edge.
            Side = ThicknessSide.Left;
        }
        #endregion

        /// <summary>Designates which side this thickness converter should set.</summary>
        public ThicknessSide Side
        {
            get { return _Side; }
            set { _Side = value; }
        }

        #region "IValueConverter Methods"

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double numValue = Conversions.ToDouble(value);
            switch (Side)
            {
                case ThicknessSide.Left:
                    return new Thickness(numValue, 0d, 0d, 0d);
                case ThicknessSide.Top:
                    return new Thickness(0d, numValue, 0d, 0d);
                case ThicknessSide.Right:
                    return new Thickness(0d, 0d, numValue, 0d);
                case ThicknessSide.Bottom:
                    return new Thickness(0d, 0d, 0d, numValue);
                default:
                    // This gives a uniform thickness, so 4 becomes 4 on the left, top, right and
                    // bottom.
                    return new Thickness(numValue);
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The converter is one-way, so TwoWay bindings that write back will throw.
            throw new NotSupportedException();
        }

        #endregion

    }

}
