Namespace Charting

    ''' <summary>
    ''' represents a background defined by a horizontal or vertical line
    ''' </summary>
    Public Interface IAxisLineBackground
        Inherits IAxisBackground
        ''' <summary>
        ''' the value defining the horizontal or vertical line
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Value As Double
        ''' <summary>
        ''' specifies the line color
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Color As String
        ''' <summary>
        ''' specifies the line thickness
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Thickness As Double
    End Interface

End Namespace
