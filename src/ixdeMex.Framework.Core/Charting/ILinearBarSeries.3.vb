Namespace Charting
Public Interface ILinearBarSeries : Inherits IDataPointSeries

    ''' <summary>
    ''' Gets or sets the bar stroke color.
    ''' </summary>
    Property StrokeColor() As Media.ArgbColor

    ''' <summary>
    ''' Gets or sets the bar stroke thickness.
    ''' </summary>
    Property StrokeThickness() As Double


End Interface

End Namespace
