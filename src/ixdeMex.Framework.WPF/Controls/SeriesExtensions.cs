/*
 * Turns a chart series into pixel coordinates and drawing shapes. GetScaledValues maps each data
 * point through the axes' current extents into the viewport, flipping Y by default;
 * ToReducedPoints then rounds those positions and drops repeats, and ToGeometry picks a marker
 * shape.
 */
using System.Collections.Generic;
using System.Windows;
using ixdeMex.Framework.Core.Charting;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Styles;

namespace ixdeMex.Framework.WPF.Controls
{
	/// <summary>Helper methods for chart series and markers</summary>
	public static class SeriesExtensions
	{
		/// <summary>
		/// Marker types without a case return null, so callers must cope with no geometry.
		/// </summary>
		public static Geometry ToGeometry(MarkerType type)
		{
			switch (type)
			{
				case MarkerType.Diamond: return Icons.DiamondGeometry;
				case MarkerType.Triangle: return Icons.TriangleGeometry;
				case MarkerType.Star: return Icons.StarGeometry;
				case MarkerType.Other: return Icons.SystemCloseGeometry;
				case MarkerType.Cross: return Icons.PlusGeometry;
				default: return null;
			}
		}
		/// <summary>Reduces the points</summary>
		public static IEnumerable<Point> ToReducedPoints(IEnumerable<ScaledDataPoint> values)
		{
			var points = new List<Point>();

			// Starting at null means the first point is always kept.
			Point? last = null;
			foreach (var pt in values)
			{
				var p = new Point(System.Math.Round(pt.X), System.Math.Round(pt.Y));
				// Only consecutive duplicates are dropped: (1.4, 2.6) and (1.2, 3.4) both round to
				// (1, 3), so the second is skipped.
				if (last != p)
					points.Add(p);

				last = p;
			}

			return points;
		}

		/// <summary>Maps pixel values for a series</summary>
		public static IEnumerable<ScaledDataPoint> GetScaledValues(IDataPointSeries series, double viewportWidth, double viewportHeight, bool reverseY = true)
		{
			var points = new List<ScaledDataPoint>();
			var xAxis = series.XAxis;
			var yAxis = series.YAxis;
			var datapoints = series.Points;

			// If either axis is missing or its extents are invalid, an empty list is returned.
			if (xAxis != null && yAxis != null)
			{
				var xExtents = xAxis.CurrentExtents;
				var yExtents = yAxis.CurrentExtents;

				if (xExtents.IsValid() && yExtents.IsValid())
				{
					var scaleX = xExtents.GetScale(viewportWidth);
					var scaleY = yExtents.GetScale(viewportHeight);

					foreach (var data in datapoints)
					{
						var x = xExtents.GetScaledValue(data.X, scaleX, xAxis.IsInverted);
						var y = yExtents.GetScaledValue(data.Y, scaleY, yAxis.IsInverted);

						// Screen Y grows downward, so with height 100 a scaled 30 becomes 70.
						if (reverseY)
							y = viewportHeight - y;

						points.Add(new ScaledDataPoint(x, y, data));
					}
				}
			}

			return points;
		}
	}
}
