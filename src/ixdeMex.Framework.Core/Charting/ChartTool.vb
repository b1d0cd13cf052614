Imports System

Namespace Charting

    ''' <summary>
    ''' represents a tool that can be activated on the chart
    ''' </summary>
    Public Enum ChartTool
        ''' <summary>
        ''' no chart tool activated
        ''' </summary>
        None
        ''' <summary>
        ''' zoom tool is active
        ''' </summary>
        Zoom
        ''' <summary>
        ''' selection tool is active
        ''' </summary>
        Selection
        ''' <summary>
        ''' placement tool is active (for annotations)
        ''' </summary>
        Placement
        ''' <summary>
        ''' selection / placement tool is active
        ''' </summary>
        SelectionPlacement
        ''' <summary>
        ''' horizontal range selection tool is active
        ''' </summary>
        HorizontalRange
        ''' <summary>
        ''' vertical range selection tool is active
        ''' </summary>
        VerticalRange
    End Enum

End Namespace
