Imports ixdeMex.Framework.Core.Charting
Imports Xunit

Public Class DataRangeTests

    <Fact>
    Public Sub Combine_UnitesTheRangesAndSkipsInvalidOnes()
        ' Combine takes the lowest minimum and the highest maximum of the valid ranges, -1 and 5,
        ' and gives an invalid range for empty input.
        Dim combined = {New DataRange(2, 5), DataRange.Invalid, New DataRange(-1, 3)}.Combine()

        Assert.Equal(New DataRange(-1, 5), combined)
        Assert.False(New DataRange() {}.Combine().IsValid())
    End Sub

    <Fact>
    Public Sub UpdateRange_GrowsFromInvalidToHoldEachValue()
        Dim range = DataRange.Invalid

        range = range.UpdateRange(4)
        Assert.Equal(New DataRange(4, 4), range)

        ' NaN leaves the range unchanged.
        range = range.UpdateRange(-2).UpdateRange(1).UpdateRange(Double.NaN)
        Assert.Equal(New DataRange(-2, 4), range)
    End Sub

    <Fact>
    Public Sub ViewportPositions_AreLinearAndInverse()
        Dim bounds As New DataRange(10, 20)

        ' 15 is halfway through 10..20, so it lands at 100 of 200, and the reverse call maps 100
        ' back to 15.
        Assert.Equal(100.0, bounds.GetViewportPositionFromValue(200, 15))
        Assert.Equal(15.0, bounds.GetValueFromViewportPosition(200, 100))
    End Sub

End Class
