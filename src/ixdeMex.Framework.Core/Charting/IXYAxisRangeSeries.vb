Namespace Charting

    ''' <summary>
    ''' represents a series with XY axes and the range of its data along each of them
    ''' </summary>
    Public Interface IXYAxisRangeSeries
        Inherits IXYAxisSeries

        ''' <summary>
        ''' the data range along the X axis
        ''' </summary>
        ReadOnly Property XRange As DataRange

        ''' <summary>
        ''' the data range along the Y axis
        ''' </summary>
        ReadOnly Property YRange As DataRange

    End Interface

End Namespace
