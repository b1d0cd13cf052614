Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a report tile
    ''' </summary>
    Public Interface IReportTile
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' grid position X
        ''' </summary>
        ''' <returns></returns>
        Property GridX As Integer

        ''' <summary>
        ''' grid position Y
        ''' </summary>
        ''' <returns></returns>
        Property GridY As Integer

        ''' <summary>
        ''' grid width
        ''' </summary>
        ''' <returns></returns>
        Property GridWidth As Integer

        ''' <summary>
        ''' grid height
        ''' </summary>
        ''' <returns></returns>
        Property GridHeight As Integer

    End Interface

End Namespace
