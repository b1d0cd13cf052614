' Adds line thickness and marker type and size to a point series.
Namespace Charting
Public Interface ILineSeries : Inherits ISeries, IDataPointSeries

    Property Thickness() As Double
    Property Marker() As MarkerType
    Property MarkerSize() As Double

End Interface
End Namespace
