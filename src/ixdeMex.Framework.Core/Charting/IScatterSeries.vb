Namespace Charting

    ''' <summary>
    ''' represents a series drawn as markers at its data points
    ''' </summary>
    Public Interface IScatterSeries
        Inherits IDataPointSeries

        Property Marker As MarkerType
        Property MarkerSize As Double

        ''' <summary>
        ''' the axes along which the points are shown relative to a reference point
        ''' </summary>
        Property RelativeModeAxis As SeriesRelativeModeAxis

        ''' <summary>
        ''' the reference point of the relative mode
        ''' </summary>
        Property RelativeModeType As SeriesRelativeModeType

    End Interface

End Namespace
