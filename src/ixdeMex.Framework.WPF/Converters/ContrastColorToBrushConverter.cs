using System;
using System.Windows.Data;
using ixdeMex.Framework.Core.Media;
using ixdeMex.Framework.WPF.Controls.Helpers;
	
namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Picks one of two brushes by how light the bound colour is, typically to keep text readable
    /// on that colour.
    /// </summary>
    public class ContrastColorToBrushConverter : IValueConverter
    {

        #region Constructors

        /// <summary>
        /// Standard constructor.
        /// </summary>
        public ContrastColorToBrushConverter()
        {
            this.Factor    = 0.5d;
            // The names are crossed over: LightBrush, black by default, is returned for dark
            // colours, and DarkBrush, white by default, for light ones.
            this.LightBrush  = System.Windows.Media.Brushes.Black;
            this.DarkBrush = System.Windows.Media.Brushes.White;
        }


        private double                _Factor;
		private System.Windows.Media.Brush   _DarkBrush;
		private System.Windows.Media.Brush   _LightBrush;

		#endregion Constructors

		#region Properties

        /// <summary>
        /// Gets or sets the boundary condition to distinguish between light and dark colors.
        /// </summary>
        public double Factor
		{
			get { return _Factor; }
            set { _Factor = value; }
		}

		/// <summary>
		/// Gets or sets the brush to be used if the color is not considered light.
		/// </summary>
		/// <value>WPF Brush.</value>
		public System.Windows.Media.Brush LightBrush
		{
			get { return _LightBrush; }
			set { _LightBrush = value; }
		}

		/// <summary>
		/// Gets or sets the brush to be used if the color is considered light.
		/// </summary>
		/// <value>WPF Brush.</value>
		public System.Windows.Media.Brush DarkBrush
		{
			get { return _DarkBrush; }
			set { _DarkBrush = value; }
		}
		#endregion Properties

		#region IValueConverter Implementation

		/// <summary>
		/// Modifies the source data before passing it to the target for display in the UI.
		/// </summary>
		/// <param name="value">The source data being passed to the target.</param>
		/// <param name="targetType">The <see cref="T:System.Type"/> of data expected by the target dependency property.</param>
		/// <param name="parameter">	An optional parameter to be used in the converter logic.</param>
		/// <param name="culture">The culture of the conversion.</param>
		/// <returns>
		///     The value to be passed to the target dependency property.
		/// </returns>
        #pragma warning disable IDE0060
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			// Values of any other type, including null, are tested as black and so get LightBrush.
			var baseColor = System.Windows.Media.Colors.Black;
			
			if (value is ArgbColor)
			{
				var argb = (ArgbColor)value;
				baseColor = System.Windows.Media.Color.FromArgb(argb.A, argb.R, argb.G, argb.B);
            }
			else if (value is System.Windows.Media.SolidColorBrush)
			{
				baseColor = ((System.Windows.Media.SolidColorBrush)value).Color;
            }
			else if (value is System.Windows.Media.Color)
			{
				baseColor = (System.Windows.Media.Color)value;
            }
			else if (value is string)
			{
                // An unparsable colour string throws from ConvertFromString.
                baseColor = (System.Windows.Media.Color)System.Windows.Media.ColorConverter.ConvertFromString(System.Convert.ToString(value));
			}
			// Factor is the lightness threshold handed to ColorHelper, 0.5 by default.
			if (!ColorHelper.IsLightColor(baseColor, this.Factor))
			{
				return this.LightBrush;
            }
			else
			{
				return this.DarkBrush;
            }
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
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			throw new NotSupportedException();
		}
        #pragma warning restore IDE0060

        #endregion
    }
}
