Namespace Charting

    ''' <summary>
    ''' represents a bar series with data points
    ''' </summary>
    Public Interface ILinearBarSeries
        Inherits IDataPointSeries

        ''' <summary>
        ''' gets the stroke thickness
        ''' </summary>
        ReadOnly Property StrokeThickness As Double

        ''' <summary>
        ''' gets the stroke color
        ''' </summary>
        ReadOnly Property StrokeColor As Media.ArgbColor

    End Interface

End Namespace
