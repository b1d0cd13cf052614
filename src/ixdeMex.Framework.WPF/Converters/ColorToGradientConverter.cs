using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Controls.Helpers;
	
namespace ixdeMex.Framework.WPF.Converters
{
	/// <summary>
	/// Converter class that can convert a Framework.Color (or a <see cref="string"/> reprresentation of a framework color)
	/// to a linear gradient brush.
	/// </summary>
	public class ColorToGradientConverter : IValueConverter
	{
		private Point _StartPoint;
		private Point _EndPoint;
		private float _BrightnessFactor;

		#region Constructors

		/// <summary>
		/// Standard constructor, initializes some properties to default values.
		/// </summary>
		public ColorToGradientConverter()
		{
			// The defaults run the gradient diagonally from the bottom-left corner (0,1) to the
			// top-right corner (1,0) in relative brush coordinates.
			this.StartPoint = new Point(0, 1);
			this.EndPoint = new Point(1, 0);
			this.BrightnessFactor = 0.3f;
		}
		#endregion Constructors

		#region Properties

		/// <summary>
		/// Gets or sets start point of the linear gradient brush.
		/// </summary>
		/// <value>Start point of the resultant linear gradient brush.</value>
		public Point StartPoint
		{
			get { return _StartPoint;  }
			set { _StartPoint = value; }
		}

		/// <summary>
		/// Gets or sets the end point of the linear gradient brush.
		/// </summary>
		/// <value>End point of the resultant linear gradient brush.</value>
		public Point EndPoint
		{
			get { return _EndPoint;  }
			set { _EndPoint = value; }
		}

		/// <summary>
		/// Gets or sets the brightness factor.
		/// </summary>
		public float BrightnessFactor
		{
			get { return _BrightnessFactor;   }
			set { _BrightnessFactor = value; }
		}

		#endregion Properties

		#region IValueConverter Implementation

		/// <summary>
		/// Modifies the source data before passing it to the target for display in the UI.
		/// </summary>
		/// <param name="value">The source data being passed to the target.</param>
		/// <param name="targetType">The <see cref="Type"/> of data expected by the target dependency property. This implementation ignores this parameter.</param>
		/// <param name="parameter">An optional parameter to be used in the converter logic. This implementation ignores this parameter.</param>
		/// <param name="culture">The culture of the conversion. This implementation ignores this parameter.</param>
		/// <returns>The value to be passed to the target dependency property.</returns>
        #pragma warning disable IDE0060
        public object Convert ( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
		{
			if (value is string)
			{
				// ConvertFromString throws for text that is not a colour name or hex form, so an
				// unparsable string fails the binding rather than falling through to the
				// unconverted return below.
				var uiBaseColor = (System.Windows.Media.Color)System.Windows.Media.ColorConverter.ConvertFromString(System.Convert.ToString(value));
                // The second stop is the base colour with its brightness shifted by
                // BrightnessFactor, 0.3 by default; how the factor is applied is left to
                // ColorHelper.
                var uiSecondColor   = ColorHelper.ChangeColorBrightness(uiBaseColor, this.BrightnessFactor);
                var uiBrush         = new LinearGradientBrush();

                uiBrush.StartPoint = this.StartPoint;
                uiBrush.EndPoint   = this.EndPoint;
                // Offset 0 carries the base colour and offset 1 the shifted one; ConvertBack
                // relies on the base colour sitting at index 0.
                uiBrush.GradientStops.Add(new GradientStop(uiBaseColor, 0));
                uiBrush.GradientStops.Add(new GradientStop(uiSecondColor, 1));

                // Freezing makes the brush read-only, so it can be shared across threads and needs
                // no change tracking; a new brush is built on every call.
                uiBrush.Freeze();

                return uiBrush;
            }

			// Otherwise return the source value without converting it...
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
			if (value is LinearGradientBrush)
			{
				var source = (LinearGradientBrush)value;

				// A brush with no stops has no base colour, so it is passed back unchanged.
				if (source.GradientStops.Count > 0)
				{
					var baseColor = source.GradientStops[0].Color;
					// Color.ToString gives the "#AARRGGBB" form, which ConvertFromString in
					// Convert reads again; the shifted second stop is discarded.
					return baseColor.ToString();
				}
			}

			return value;
		}

		#endregion IValueConverter Implementation
    }
}
