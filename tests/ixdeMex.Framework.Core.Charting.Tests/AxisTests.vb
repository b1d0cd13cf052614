Imports ixdeMex.Framework.Core.Charting
Imports Xunit

Public Class AxisTests

    ''' <summary>
    ''' Builds a chart with a bottom and a left linear axis and hands both axes back through ByRef,
    ''' so each test can inspect the same instances the chart uses.
    ''' </summary>
    Private Shared Function CreateChart(ByRef xAxis As LinearAxis, ByRef yAxis As LinearAxis) As Chart
        Dim chart As New Chart()
        xAxis = New LinearAxis() With {.Position = AxisPosition.Bottom}
        yAxis = New LinearAxis() With {.Position = AxisPosition.Left}
        chart.Axes.Add(xAxis)
        chart.Axes.Add(yAxis)
        Return chart
    End Function

    <Fact>
    Public Sub SeriesData_SetsTheAxisRangeAndBounds()
        Dim xAxis As LinearAxis = Nothing, yAxis As LinearAxis = Nothing
        Dim chart = CreateChart(xAxis, yAxis)
        Dim series As New LineSeries()
        chart.Series.Add(series)

        ' The points are added after the series has joined the chart, so the axis ranges must
        ' follow point changes rather than be read once on Add.
        series.Points.AddRange({New DataPoint(1, 12), New DataPoint(4, 37), New DataPoint(9, 20)})

        ' With one axis per position, the series takes the chart's bottom and left axes.
        Assert.Same(xAxis, series.XAxis)
        Assert.Same(yAxis, series.YAxis)
        ' Each range is the minimum and maximum of the points: X 1..9 and Y 12..37.
        Assert.Equal(New DataRange(1, 9), xAxis.DataRange)
        Assert.Equal(New DataRange(12, 37), yAxis.DataRange)

        ' The bounds hold the data, end on whole steps, and are what the axis shows.
        Dim bounds = yAxis.ActualBounds
        Assert.True(bounds.IsValid())
        Assert.True(bounds.MinValue <= 12 AndAlso bounds.MaxValue >= 37)
        ' A zero IEEE remainder, to nine places, means MinValue is a whole multiple of StepSize.
        Assert.Equal(0.0, System.Math.IEEERemainder(bounds.MinValue, bounds.StepSize), 9)
        Assert.Equal(bounds.ToDataRange(), yAxis.CurrentExtents)
        Assert.Equal(bounds, yAxis.CalculatedIntervals)
    End Sub

    <Fact>
    Public Sub RadialAxis_ExtentsFollowNewData()
        ' The test runs under a plain SynchronizationContext, and the previous context is put back
        ' in Finally so later tests on this thread keep theirs.
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
        Try
            Dim axis As New RadialAxis()
            axis.DataRange = New DataRange(0, 37)

            ' The extents are not expected to change at once, so the check polls for up to five
            ' seconds.
            Assert.True(Threading.SpinWait.SpinUntil(Function() axis.CurrentExtents.Max >= 37, 5000))
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub

    <Fact>
    Public Sub ExplicitBounds_AreKeptAndZoomReturnsToThem()
        Dim xAxis As LinearAxis = Nothing, yAxis As LinearAxis = Nothing
        Dim chart = CreateChart(xAxis, yAxis)
        chart.Series.Add(New LineSeries())
        DirectCast(chart.Series(0), LineSeries).Points.AddRange({New DataPoint(0, 3), New DataPoint(1, 7)})

        ' Explicit bounds take the place of the data range 3..7 in ActualBounds.
        yAxis.Bounds = New DataRange(0, 100)
        Assert.Equal(0.0, yAxis.ActualBounds.MinValue)
        Assert.Equal(100.0, yAxis.ActualBounds.MaxValue)

        ' Zoom changes only the visible extents, and the bounds stay at 0..100.
        yAxis.Zoom(20, 40)
        Assert.Equal(New DataRange(20, 40), yAxis.CurrentExtents)
        Assert.False(yAxis.IsZoomedToExtents())

        ' Zooming the chart to extents brings the axis back to its explicit bounds, not to the
        ' data.
        chart.ZoomToExtents()
        Assert.Equal(New DataRange(0, 100), yAxis.CurrentExtents)
    End Sub

    <Fact>
    Public Sub RemovingTheLastSeries_InvalidatesTheAxisRange()
        Dim xAxis As LinearAxis = Nothing, yAxis As LinearAxis = Nothing
        Dim chart = CreateChart(xAxis, yAxis)
        Dim first As New LineSeries(), second As New LineSeries()
        chart.Series.Add(first)
        chart.Series.Add(second)
        first.Points.AddRange({New DataPoint(0, 1), New DataPoint(2, 3)})
        second.Points.AddRange({New DataPoint(5, -4), New DataPoint(6, 0)})
        ' The Y range spans both series: -4 comes from the second series and 3 from the first.
        Assert.Equal(New DataRange(-4, 3), yAxis.DataRange)

        chart.Series.Remove(second)
        ' Removing a series shrinks the range to what is left, 1..3.
        Assert.Equal(New DataRange(1, 3), yAxis.DataRange)

        chart.Series.Clear()
        ' With no series there is no data, so the range and the bounds are both invalid.
        Assert.False(yAxis.DataRange.IsValid())
        Assert.False(yAxis.ActualBounds.IsValid())
    End Sub

    <Fact>
    Public Sub RelativeMode_RebasesThePointsAndTheRange()
        Dim series As New LineSeries()
        series.Points.AddRange({New DataPoint(10, 100), New DataPoint(12, 130)})

        ' Y values become offsets from 100, which is the first and lowest Y: 100 - 100 = 0 and 130
        ' - 100 = 30, and YRange follows the rebased values.
        series.RelativeMode = SeriesRelativeModeAxis.YAxis

        Assert.Equal({0.0, 30.0}, series.ActualPoints.Select(Function(p) p.Y).ToArray())
        Assert.Equal(New DataRange(0, 30), DirectCast(series, IDataPointSeries).YRange)
    End Sub

    <Fact>
    Public Sub ScatterRelativeToAverage_CentresThePointsAndClearsALostSelection()
        Dim series As New ScatterSeries({New DataPoint(1, 10), New DataPoint(3, 20)})
        series.SelectedPoint = New DataPoint(3, 20)

        ' Average mode subtracts the means, X 2 and Y 15, on both axes, so (1, 10) becomes (-1,
        ' -5) and (3, 20) becomes (1, 5).
        series.RelativeModeType = SeriesRelativeModeType.Average
        series.RelativeModeAxis = SeriesRelativeModeAxis.XYAxes

        Assert.Equal({New DataPoint(-1, -5), New DataPoint(1, 5)}, series.ActualPoints.ToArray())
        Assert.Equal(New DataRange(-5, 5), DirectCast(series, IDataPointSeries).YRange)
        ' The selected point (3, 20) is not among the rebased points, so the selection is cleared.
        Assert.Null(series.SelectedPoint)
    End Sub

    <Fact>
    Public Sub ViewportConversions_FlipVerticalAxes()
        Dim xAxis As LinearAxis = Nothing, yAxis As LinearAxis = Nothing
        CreateChart(xAxis, yAxis)
        xAxis.CurrentExtents = New DataRange(0, 100)
        yAxis.CurrentExtents = New DataRange(0, 100)

        ' The value 25 of 0..100 across 200 units sits at 50 on the horizontal axis, while the
        ' vertical axis counts from the top, giving 200 - 50 = 150.
        Assert.Equal(50.0, xAxis.GetViewportPositionForValue(200, 25))
        Assert.Equal(150.0, yAxis.GetViewportPositionForValue(200, 25))
        ' Because the axis is flipped, viewport 20 maps to value 90 and viewport 60 to value 70,
        ' so the range is 70..90.
        Assert.Equal(New DataRange(70, 90), yAxis.GetDataRangeForViewport(200, 20, 60))
    End Sub

    <Fact>
    Public Sub DateTimeAxis_BoundsAreDatesOverTicks()
        Dim axis As New DateTimeAxis()
        Dim range As New Data.DateTimeRange(New Date(2024, 3, 1, 6, 0, 0), New Date(2024, 3, 2, 18, 0, 0))

        axis.Bounds = range

        Assert.Equal(range.StartDateTime, axis.Bounds.StartDateTime)
        Assert.Equal(range.EndDateTime, axis.Bounds.EndDateTime)
        ' ActualBounds stores the dates as tick counts held in doubles.
        Assert.Equal(CDbl(range.StartDateTime.Ticks), axis.ActualBounds.MinValue)
        ' The formatter takes ticks and writes the date and the time on two lines.
        Assert.Equal("2024-03-01" & vbNewLine & "06:00:00", DirectCast(axis, IAxis).ValueFormatter()(range.StartDateTime.Ticks))
    End Sub

    <Fact>
    Public Sub AutoColors_GiveNewSeriesTheLeastUsedColor()
        Dim chart As New Chart()
        chart.Series.AutoColors = {"#FF0000", "#0000FF"}

        ' The first series brings red itself, so the second gets blue, the least used color; once
        ' the red series is removed red has no users, so the third series gets it.
        chart.Series.Add(New LineSeries() With {.Color = "#FF0000"})
        Dim second As New LineSeries()
        chart.Series.Add(second)
        chart.Series.Remove(chart.Series(0))
        Dim third As New LineSeries()
        chart.Series.Add(third)

        Assert.Equal("#0000FF", second.Color)
        Assert.Equal("#FF0000", third.Color)
    End Sub

End Class
