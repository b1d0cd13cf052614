Namespace Charting

    ''' <summary>
    ''' represents a series with a marker
    ''' </summary>
    Public Interface IMarkerSeries
        ''' <summary>
        ''' gets the marker definition
        ''' </summary>
        ReadOnly Property Marker As MarkerType

        ''' <summary>
        ''' gets the marker size
        ''' </summary>
        ReadOnly Property MarkerSize As Double

    End Interface
End Namespace
