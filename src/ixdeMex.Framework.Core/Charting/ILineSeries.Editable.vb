' Adds editable line thickness and marker styling to a data-point series.
Namespace Charting

	Public Interface ILineSeries
		Inherits IDataPointSeries

		Property Thickness As Double
		Property Marker As MarkerType
		Property MarkerSize As Double

		ReadOnly Property HasMarkers As Boolean
	End Interface

End Namespace
