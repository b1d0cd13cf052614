Namespace Charting


''' <summary>
''' Tile that owns a Chart created along with it. The property is read-only, so the chart can be
''' configured but not replaced.
''' </summary>
Public Class ReportTileChart
    Inherits ReportTile
    Implements IReportTileChart

    ''' <summary>The chart to be displayed in the tile.</summary>
    Public ReadOnly Property Chart As IChart Implements IReportTileChart.Chart
        Get
            Return Me._Chart
        End Get
    End Property
    ''' <summary>
    ''' Created with the tile, so Chart is never Nothing.
    ''' </summary>
    Private ReadOnly _Chart As New Chart

End Class

End Namespace
