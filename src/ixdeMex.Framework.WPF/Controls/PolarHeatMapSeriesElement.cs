/*
 * Draws a polar heat map by placing each data point around the element's centre from its angle and
 * scaled radius. Each point is painted as a small square into a cached WriteableBitmap, with the
 * square's alpha holding the point's scaled value. Every pixel is then recoloured through the
 * series gradient, and the bitmap is drawn over the render area. Changes to the data collection
 * and to visibility invalidate the visual, so OnRender repeats the whole pass. EnsureBitmap has to
 * run first so the bitmap matches the current render size.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Media;

namespace ixdeMex.Framework.WPF.Controls
{
	public class PolarHeatMapSeriesElement : SeriesElementBase<IPolarHeatMapSeries>
	{
		#region Constructors
		public PolarHeatMapSeriesElement(IPolarHeatMapSeries series)
			: base(series)
		{
			_renderVisual = new DrawingVisual();
			// Only collections that raise change notifications are watched; the weak event manager
			// keeps the series' collection from holding this element alive.
			if (series.Data is INotifyCollectionChanged dataSeriesCollection)
			{
				CollectionChangedEventManager.AddHandler(dataSeriesCollection, OnSeriesDataCollectionChanged);
			}
			IsVisibleChanged += (s, e) => InvalidateVisual();
		}
		#endregion

		#region Event Handlers
		protected virtual void OnSeriesDataCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			InvalidateVisual();
		}
		protected override void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			base.OnSeriesPropertyChanged(sender, e);
		}
		#endregion

		#region Rendering
		private readonly DrawingVisual _renderVisual;
		private RenderTargetBitmap _inputBitmap;
		private WriteableBitmap _outputBitmap;
		protected override void OnRender(DrawingContext drawingContext)
		{
			// Nothing is drawn without a gradient, which TransformPixelColor depends on for every
			// pixel.
			if (!IsVisible || Series?.Gradient == null)
			{ return; }

			var center = new Point(ActualWidth / 2, ActualHeight / 2);
			// Half the smaller side keeps the circle inside the element, e.g. 400×300 gives a
			// radius of 150.
			var radius = Math.Min(ActualWidth / 2, ActualHeight / 2);
			var radiusAxis = ((IPolarAxisSeries)Series).RadialAxis;
			var angleOrigin = -90;
			var pointSize = 10;

			var radiusScale = radiusAxis.CurrentExtents.GetScale(radius);
			var scaleScaleDataToGradient = Series.ValueRange.GetScale(1);

			EnsureBitmap();
			using (var context = _outputBitmap.GetBitmapContext())
			{
				// The bitmap is reused across renders, so it is cleared to stop points from the
				// previous pass from remaining.
				_outputBitmap.Clear();
				foreach (var dataValue in Series.Data)
				{
					var angleValue = dataValue.AngleValue + angleOrigin;
					var radiusValue = radiusAxis.CurrentExtents.GetScaledValue(dataValue.RadiusValue, radiusScale, divideByScale: false);
					var point = center.PointAtAngle(angleValue, radiusValue, radiusValue);

					// The data value is scaled against a length of 1 and passed with black, so the
					// colour's alpha carries the value for TransformPixelColor to read back.
					var dataColor = WriteableBitmapExtensions.ConvertColor(
						Series.ValueRange.GetScaledValue(dataValue.DataValue, scaleScaleDataToGradient, divideByScale: false),
						Colors.Black);

					// The square spans from the point to ten pixels right and down, so the point
					// is its top-left corner rather than its centre.
					_outputBitmap.FillRectangle(
						(int)Math.Round(point.X), (int)Math.Round(point.Y), (int)Math.Round(point.X + pointSize), (int)Math.Round(point.Y + pointSize),
						dataColor, true);
				}

				_outputBitmap.ForEach((x, y, c) => TransformPixelColor(c));
			}

			drawingContext.DrawImage(_outputBitmap, new Rect(RenderSize));
		}
		private void EnsureBitmap()
		{
			var width = Math.Round(RenderSize.Width);
			var height = Math.Round(RenderSize.Height);

			// The bitmaps are rebuilt only when the rounded render size changes, with pixel counts
			// equal to the rounded size and DPI set to 96 times the display scale.
			if (_outputBitmap == null || _outputBitmap.Width != width || _outputBitmap.Height != height)
			{
				var dpiScale = VisualTreeHelper.GetDpi(this);
				
				_inputBitmap = new RenderTargetBitmap(
					(int)Math.Round(width),
					(int)Math.Round(height),
					dpiScale.DpiScaleX * 96,
					dpiScale.DpiScaleY * 96,
					PixelFormats.Pbgra32);

				_outputBitmap = new WriteableBitmap(
					(int)Math.Round(width),
					(int)Math.Round(height),
					dpiScale.DpiScaleX * 96,
					dpiScale.DpiScaleY * 96,
					PixelFormats.Pbgra32,
					null);
			}
		}
		private Color TransformPixelColor(Color source)
		{
			// Transparent always means no value
			if (source.A == 0) { return Colors.Transparent; }

			// Alpha 0 is reserved for empty pixels, so alpha 1–255 maps to 0–1. For example, 1
			// gives Gradient.Min, 255 gives Gradient.Max, and 128 gives 127/254 = 0.5, the
			// midpoint.
			var normalizedAlpha = (((double)source.A) - 1) / 254;
			var colorRange = Series.Gradient.Max - Series.Gradient.Min;
			var value = Series.Gradient.Min + (normalizedAlpha * colorRange);
				
			return Series.Gradient.GetColorForValue(value).ToWindowsColor();
		}
		#endregion
	}
}
