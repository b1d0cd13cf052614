using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Windows;
using System.Windows.Data;
using Point = System.Drawing.Point;
using Size = System.Drawing.Size;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter class that converts a <see cref="Thickness"/> instance into another <see cref="Thickness"/> instance
	/// with values for sides that can be provided by a converter parameter. If the parameter is null, the resultant thickness
	/// object will be equal the value object.
	/// </summary>
	public class ThicknessConverter : MarkupExtensionConverter<ThicknessConverter>
	{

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
            if ((value is Thickness) && (parameter is string))
            {
                var sourceThickness = (Thickness)value;
                var converterPara   = (string)parameter;

                // The codes are case-sensitive and their letters must appear in L, T, R, B order,
                // so "RL" or "lr" falls to the default and returns the thickness unchanged.
                switch (converterPara ?? "")
                {
                    case ("L"):
                        // Sides not named in the parameter are set to 0; for example,
                        // Thickness(4,5,6,7) with "LR" gives (4,0,6,0).
                        return new Thickness(sourceThickness.Left, 0, 0, 0);

                    case ("T"):
                        return new Thickness(0, sourceThickness.Top, 0, 0);

                    case ("R"):
                        return new Thickness(0, 0, sourceThickness.Right, 0);

                    case ("B"):
                        return new Thickness(0, 0, 0, sourceThickness.Bottom);

                    case ("LR"):
                        return new Thickness(sourceThickness.Left, 0, sourceThickness.Right, 0);

                    case ("TB"):
                        return new Thickness(0, sourceThickness.Top, 0, sourceThickness.Bottom);

                    case ("LT"):
                        return new Thickness(sourceThickness.Left, sourceThickness.Top, 0, 0);

                    case ("TR"):
                        return new Thickness(0, sourceThickness.Top, sourceThickness.Right, 0);

                    case ("RB"):
                        return new Thickness(0, 0, sourceThickness.Right, sourceThickness.Bottom);

                    case ("LB"):
                        return new Thickness(sourceThickness.Left, 0, 0, sourceThickness.Bottom);

                    case ("LTR"):
                        return new Thickness(sourceThickness.Left, sourceThickness.Top, sourceThickness.Right, 0);

                    case ("TRB"):
                        return new Thickness(0, sourceThickness.Top, sourceThickness.Right, sourceThickness.Bottom);

                    case ("LRB"):
                        return new Thickness(sourceThickness.Left, 0, sourceThickness.Right, sourceThickness.Bottom);

                    case ("LTB"):
                        return new Thickness(sourceThickness.Left, sourceThickness.Top, 0, sourceThickness.Bottom);

                    default:
                        return sourceThickness;
                }
            }
            // Otherwise return the source value without converting it...
            return value;
		}

		#endregion

	}
}
