Namespace Charting

    ''' <summary>
    ''' represents a background image with a color
    ''' represented by an area
    ''' </summary>
    Public Interface IAxisAreaBackground
        Inherits IAxisBackground
        ''' <summary>
        ''' a pattern used as the brush
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Pattern As Media.PatternStyle
        ''' <summary>
        ''' a color used for the pattern style
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Color As String
        ''' <summary>
        ''' the data range of the area
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Range As DataRange
    End Interface


End Namespace
