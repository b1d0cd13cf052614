Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Collections

Namespace Charting

    ''' <summary>
    ''' represents a report
    ''' </summary>
    Public Interface IReport
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' the report title
        ''' </summary>
        ''' <returns></returns>
        Property Title As String

        ''' <summary>
        ''' grid size
        ''' </summary>
        ''' <returns></returns>
        Property GridSize As Double

        ''' <summary>
        ''' grid spacing in pixels
        ''' </summary>
        ''' <returns></returns>
        Property GridSpacing As Double

        ''' <summary>
        ''' gets the report pages
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Pages As IRangeList(Of IReportPage)

    End Interface

End Namespace
