Imports ixdeMex.Framework.Core.Charting
Imports Xunit

Public Class TrendTests

    <Fact>
    Public Sub LinearTrendLine_FitsTheSourcePoints()
        Dim source As New LineSeries()
        source.Points.AddRange({New DataPoint(0, 2), New DataPoint(1, 2), New DataPoint(2, 6), New DataPoint(3, 6)})

        ' The trend line is built from the source series and drawn from that series' points.
        Dim trend As New TrendLineSeries(source) With {.Type = TrendLineType.Linear}

        ' Least squares through the four points: y = 1.6x + 1.6, drawn from the first to the last X.
        Assert.Equal(2, trend.Points.Count)
        Assert.Equal(0.0, trend.Points(0).X)
        Assert.Equal(1.6, trend.Points(0).Y, 9)
        Assert.Equal(3.0, trend.Points(1).X)
        Assert.Equal(6.4, trend.Points(1).Y, 9)
    End Sub

    <Fact>
    Public Sub AverageTrendLine_FollowsSourceEditsAndPeriod()
        Dim source As New LineSeries()
        source.Points.AddRange({New DataPoint(0, 2), New DataPoint(1, 4), New DataPoint(2, 6)})
        ' Period 2 averages each value with the one before it.
        Dim trend As New TrendLineSeries(source) With {.Type = TrendLineType.SimpleAverage, .Period = 2}

        ' The point is added after the trend exists, so the trend must recompute when the source
        ' changes.
        source.Points.Add(New DataPoint(3, 10))

        ' The first value stands alone as 2, then (2 + 4) / 2 = 3, (4 + 6) / 2 = 5 and (6 + 10) /
        ' 2 = 8, each at its source X.
        Assert.Equal({2.0, 3.0, 5.0, 8.0}, trend.Points.Select(Function(p) p.Y).ToArray())
        Assert.Equal({0.0, 1.0, 2.0, 3.0}, trend.Points.Select(Function(p) p.X).ToArray())
    End Sub

    <Fact>
    Public Sub SMA_SlidesTheWindowAfterWarmUp()
        ' Until four values have arrived, each output averages what is there: 2, 3, 4, 5. After
        ' that the window slides, giving (4 + 6 + 8 + 10) / 4 = 7 and (6 + 8 + 10 + 12) / 4 = 9.
        Dim result = TrendCalculators.SMA({2.0, 4.0, 6.0, 8.0, 10.0, 12.0}, 4).ToArray()

        Assert.Equal({2.0, 3.0, 4.0, 5.0, 7.0, 9.0}, result)
    End Sub

    <Fact>
    Public Sub WMA_WeightsTheNewestValuesMost()
        Dim result = TrendCalculators.WMA({1.0, 2.0, 3.0, 4.0}, 3).ToArray()

        ' (1*1 + 2*2) / 3, then (1 + 4 + 9) / 6, then (2 + 6 + 12) / 6.
        Assert.Equal(1.0, result(0), 9)
        Assert.Equal(5.0 / 3.0, result(1), 9)
        Assert.Equal(14.0 / 6.0, result(2), 9)
        Assert.Equal(20.0 / 6.0, result(3), 9)
    End Sub

    <Fact>
    Public Sub EMA_SeedsWithTheMeanThenWeights()
        ' Before the period is filled the output is the running mean, 2 then 3.
        Dim result = TrendCalculators.EMA({2.0, 4.0, 6.0, 10.0}, 3).ToArray()

        ' Mean of the first three values is 4; then (10 - 4) * 2 / (3 + 1) + 4.
        Assert.Equal({2.0, 3.0, 4.0, 7.0}, result)
    End Sub

    <Fact>
    Public Sub MovingSum_AndNaNInput_RepeatsLastValue()
        ' NaN repeats the last sum, 3, and is left out of the window, so the next sums are 2 + 3 =
        ' 5 and 3 + 4 = 7.
        Dim result = TrendCalculators.MovingSum({1.0, 2.0, Double.NaN, 3.0, 4.0}, 2).ToArray()

        Assert.Equal({1.0, 3.0, 3.0, 5.0, 7.0}, result)
    End Sub

    <Fact>
    Public Sub STDEV_IsThePopulationDeviationAroundTheMovingAverage()
        Dim result = TrendCalculators.STDEV({2.0, 4.0, 4.0, 4.0}, 2).ToArray()

        ' Second value: average 3 of (2, 4), deviation 1. Fourth: window (4, 4), deviation 0.
        Assert.Equal(0.0, result(0), 9)
        Assert.Equal(1.0, result(1), 9)
        Assert.Equal(0.0, result(3), 9)
    End Sub

End Class
