Namespace Charting

    ''' <summary>
    ''' represents a background defined by gridlines
    ''' </summary>
    Public Interface IAxisGridLinesBackground
        Inherits IAxisBackground
        ''' <summary>
        ''' a color defining the gridline color
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property LineColor As String
        ''' <summary>
        ''' the gridline thickness
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property LineThickness As Double
        ''' <summary>
        ''' a first color of gridline alternate intervals
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property IntervalColor1 As String
        ''' <summary>
        ''' a second color of gridline alternate intervals
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property IntervalColor2 As String
    End Interface


End Namespace
