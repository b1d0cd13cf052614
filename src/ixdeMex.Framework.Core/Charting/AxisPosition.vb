Imports System

Namespace Charting

    ''' <summary>
    ''' represents an axis position
    ''' </summary>
    Public Enum AxisPosition
        ''' <summary>
        ''' unknown position
        ''' </summary>
        None
        ''' <summary>
        ''' left
        ''' </summary>
        Left
        ''' <summary>
        ''' right
        ''' </summary>
        Right
        ''' <summary>
        ''' top
        ''' </summary>
        Top
        ''' <summary>
        ''' bottom
        ''' </summary>
        Bottom
    End Enum

End Namespace
