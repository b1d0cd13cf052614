Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a report page
    ''' </summary>
    Public Interface IReportPage
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' the page title
        ''' </summary>
        ''' <returns></returns>
        Property Title As String

        ''' <summary>
        ''' gets report tiles
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Tiles As Collections.IRangeList(Of IReportTile)

    End Interface

End Namespace
