Namespace Charting

    ''' <summary>
    ''' represents a line series with data points
    ''' </summary>
    Public Interface ILineSeries
        Inherits IDataPointSeries, IMarkerSeries
        ''' <summary>
        ''' Line thickness; markers come from IMarkerSeries and points from IDataPointSeries.
        ''' </summary>
        ReadOnly Property Thickness As Double


    End Interface

End Namespace
