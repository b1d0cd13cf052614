Namespace Charting

    ''' <summary>
    ''' represents a report tile with text
    ''' </summary>
    Public Interface IReportTileText
        Inherits IReportTile

        ''' <summary>
        ''' rich content to display
        ''' </summary>
        ''' <returns></returns>
        Property RichText As String

    End Interface

End Namespace
