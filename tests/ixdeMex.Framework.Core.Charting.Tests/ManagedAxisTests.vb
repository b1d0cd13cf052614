Imports ixdeMex.Framework.Core.Charting
Imports Xunit

Public Class ManagedAxisTests

    <Fact>
    Public Sub EqualRangeStrategy_GivesEveryAxisTheWidestSpanAroundItsData()
        ' Both axes share one strategy, which ties their spans together.
        Dim strategy As New EqualRangeAxisStrategy()
        Dim narrow As New ManagedAxis(strategy) With {.Position = AxisPosition.Left}
        Dim wide As New ManagedAxis(strategy) With {.Position = AxisPosition.Right}

        wide.DataRange = New DataRange(0, 40)
        narrow.DataRange = New DataRange(90, 110)

        ' The narrow data span of 20 is stretched to the wide axis's span of at least 40, while it
        ' still holds 90..110.
        Dim wideSpan = wide.CurrentExtents.Range
        Assert.True(wideSpan >= 40)
        Assert.Equal(wideSpan, narrow.CurrentExtents.Range, 9)
        Assert.True(narrow.CurrentExtents.Min <= 90 AndAlso narrow.CurrentExtents.Max >= 110)
        Assert.Equal(narrow.ActualBounds.ToDataRange(), narrow.CurrentExtents)
    End Sub

End Class
