' Maps a series' data points from axis value space to viewport pixel space. It uses each axis'
' current extents, a linear scale, optional axis inversion and an optional vertical flip.
Namespace Charting
Public Module IDataPointSeriesExtensions
    ''' <summary>
    ''' Get the data points for the series in scaled values
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function GetScaledValues(ByVal series As IDataPointSeries, viewportWidth As Double, viewportHeight As Double, Optional reverseY As Boolean = True) As IEnumerable(Of ScaledDataPoint)
        ' Returns an empty list, not Nothing, when an axis is missing or its extents are invalid.
        Dim result As New List(Of ScaledDataPoint)
        Dim xAxis = series.XAxis
        Dim yAxis = series.YAxis
        Dim dataPoints = series.Points
        If xAxis Is Nothing OrElse yAxis Is Nothing Then Return result
        Dim xRange = xAxis.CurrentExtents
        Dim yRange = yAxis.CurrentExtents
        If Not xRange.IsValid OrElse Not yRange.IsValid Then Return result
        Dim sx = GetScale(xRange, viewportWidth)
        Dim sy = GetScale(yRange, viewportHeight)

        For Each p In dataPoints
            Dim x = GetScaledValue(xRange, p.X, sx, xAxis.IsInverted)
            Dim y = GetScaledValue(yRange, p.Y, sy, yAxis.IsInverted)

            If reverseY Then
                ' Flips the value within the viewport height. Example: with a height of 100, a
                ' scaled y of 30 becomes 70.
                y = viewportHeight - y
            End If

            result.Add(New ScaledDataPoint(x, y, p))
        Next
        Return result
    End Function

    Public Function GetScale(target As DataRange, targetSize As Double) As Double
        ' Gives pixels per data unit. Example: extents 0..50 across 200 pixels gives a scale of 4.
        Return targetSize / (target.Max - target.Min)
    End Function

    ''' <summary>
    ''' Measures the distance from Min, or from Max when the axis is inverted. Example: on 0..50
    ''' with scale 4, value 10 maps to 40, or to 160 when inverted.
    ''' </summary>
    Public Function GetScaledValue(target As DataRange, value As Double, scale As Double, isInverted As Boolean) As Double
        If isInverted Then
            Return (target.Max - value) * scale
        Else
            Return (value - target.Min) * scale
        End If

    End Function

    Public Function GetScaledValue(target As DataRange, value As Date, scale As Double, isInverted As Boolean) As Double
        ' Dates are scaled by their Ticks, so the range must be expressed in ticks as well.
        Return GetScaledValue(target, value.Ticks, scale, isInverted)
    End Function
End Module
End Namespace
