Namespace Charting

    ''' <summary>
    ''' represents a series with XY axes
    ''' </summary>
    Public Interface IXYAxisSeries
        Inherits ISeries
        ''' <summary>
        ''' X axis to use
        ''' </summary>
        ''' <returns></returns>
        Property XAxis As IAxis
        ''' <summary>
        ''' Y axis to use
        ''' </summary>
        ''' <returns></returns>
        Property YAxis As IAxis
    End Interface


End Namespace
