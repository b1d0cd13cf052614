Namespace Charting

    ''' <summary>
    ''' represents a report tile with a chart
    ''' </summary>
    Public Interface IReportTileChart
        Inherits IReportTile

        ''' <summary>
        ''' chart to display
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Chart As IChart

    End Interface

End Namespace
