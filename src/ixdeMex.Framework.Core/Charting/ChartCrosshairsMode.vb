Imports System

Namespace Charting

    ''' <summary>
    ''' represents crosshair mode
    ''' </summary>
    Public Enum ChartCrosshairsMode
        ''' <summary>
        ''' no crosshairs
        ''' </summary>
        None
        ''' <summary>
        ''' only horizontal line
        ''' </summary>
        Horizontal
        ''' <summary>
        ''' only vertical line
        ''' </summary>
        Vertical
        ''' <summary>
        ''' both lines
        ''' </summary>
        Both
    End Enum

End Namespace
