using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using System.Windows.Media;
using ixdeMex.Framework.Core.Media;
using DrawingColor = System.Drawing.Color;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converts an enumerable of framework colors into media colors and vice versa.
	/// </summary>
	public class EnumerableColorConverter : MarkupExtensionConverter<EnumerableColorConverter>
	{
        #region Constructors

        /// <summary>
		/// Standard constructor.
		/// </summary>
        public EnumerableColorConverter()
        {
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
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            if (value is IEnumerable<string>)
            {
                var uiColors = (IEnumerable<string>)value;
                // Strings are mapped lazily to ArgbColor, and this sequence then matches the
                // branch below; the parsing runs only when ToList enumerates it.
                value = uiColors.Select(x => new ArgbColor(x));
            }

            if (value is IEnumerable<ArgbColor>)
			{
				var uiColors = (IEnumerable<ArgbColor>)value;
				// ToList materialises the list, so each call gives a fresh list with every string
				// parsed once.
				return uiColors.Select(argb => System.Windows.Media.Color.FromArgb(argb.A, argb.R, argb.G, argb.B)).ToList();
			}

			// Otherwise return the source value without converting it...
			return value;
		}

		#endregion
    }
}
