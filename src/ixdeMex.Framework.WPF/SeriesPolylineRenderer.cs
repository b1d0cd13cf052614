/*
 * Keeps a pen built from a line series' thickness and color. The pen is made at construction and
 * rebuilt whenever the source reports either property changed, each time followed by Render.
 */
using ixdeMex.Framework.Core.Charting;using ixdeMex.Framework.WPF.Media;using System;using System.Collections.Generic;using System.ComponentModel;using System.Linq;using System.Windows;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{

	public class SeriesPolylineRenderer : DrawingVisual
	{
		private Pen _Pen;
		private readonly SeriesElementBase _Source;
		
		public SeriesPolylineRenderer(SeriesElementBase source) : base()
		{
			_Source = source;
			UpdatePen();
			Render();
			// Subscribing after the first UpdatePen means the pen exists before any change event
			// arrives; the handler also keeps this visual referenced by the source.
			source.SeriesPropertyChanged += OnSeriesPropertyChanged;
		}

		protected ILineSeries LineSeries
		{
			get
			{
				return ((ILineSeries)_Source.Series);
			}
		}
		private void OnSeriesPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			switch (e.PropertyName ?? "")
			{
				case nameof(LineSeries.Thickness):
				case nameof(LineSeries.Color):
					UpdatePen();
					Render();
					break;
			}
		}

		
		private void UpdatePen()
		{
			ILineSeries series = LineSeries;
			// With no series, thickness falls back to 0 and the color passed on is null.
			double thickness = series?.Thickness ?? 0;
			_Pen = BrushUtility.PenFromColor(series?.Color, thickness, null, true);
		}
		private void Render()
		{
			if (_Pen is null)
			{
				return;
			}
		}
	}
}
