/*
 * A DrawingVisual that holds the series element it was created for.
 */
using System;using System.Windows.Media;namespace ixdeMex.Framework.WPF.Controls
{
	public class SeriesMarkerRenderer : DrawingVisual
	{
		private readonly SeriesElementBase _Source;
		
		public SeriesMarkerRenderer(SeriesElementBase source)
		{
			_Source = source;
		}
	}
}
