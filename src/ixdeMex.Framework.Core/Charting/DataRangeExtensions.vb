Imports System.Collections.Generic

Namespace Charting


''' <summary>Provides extension methods for the DataRange structure.</summary>
Public Module DataRangeExtensions

    ''' <summary>Combines many ranges together into a single range which represents the smallest range which includes all values from all ranges which can be represented as a numeric range.</summary>
    ''' <param name="items">The list of items containing the ranges which should be combined together.</param>
    ''' <returns>A single range which is overlapped by all ranges in the given list.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Combine(items As IEnumerable(Of DataRange)) As DataRange
        ' Starts from Invalid because + keeps the other range's bound when one side is NaN, so the
        ' first item simply replaces it. For example, Invalid + (2, 5) = (2, 5), then + (1, 3) =
        ' (1, 5). An empty list returns Invalid.
        Dim r = DataRange.Invalid

        For Each item In items
            r += item
        Next

        Return r
    End Function


    ''' <summary>
    ''' Widens the range so that it holds the value. An invalid range becomes the value alone; a NaN
    ''' value leaves the range as it is.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function UpdateRange(range As DataRange, value As Double) As DataRange
        Return range + New DataRange(value, value)
    End Function

    ''' <summary>Gets the viewport coordinate of the specified value within the bounds of a larger area.</summary>
    ''' <param name="bounds">The range of values displayed in the viewport.</param>
    ''' <param name="viewportSize">The size of the viewport, in the same units to be used for the radius of the viewpoint.</param>
    ''' <param name="value">The value to convert to a coordinate.</param>
    ''' <returns>The viewport coordinate of the specified value.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetViewportPositionFromValue(bounds As DataRange, viewportSize As Double, value As Double) As Double
        ' Linear mapping from value to position. For example, bounds (10, 20), size 200 and value
        ' 15 give 100. A zero or NaN Range yields NaN or Infinity instead of throwing.
        Return viewportSize * ((value - bounds.Min) / bounds.Range)
    End Function

    ''' <summary>Gets the value at a specific location within the viewport of an area bounded the specified data ranges.</summary>
    ''' <param name="bounds">The range of values represented by the viewport.</param>
    ''' <param name="viewportSize">The size of the entire viewport.</param>
    ''' <param name="viewportPosition">The position within the viewport of the position to get the value.</param>
    ''' <returns>The value for the viewport position within the region bounded by the given ranges.</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetValueFromViewportPosition(bounds As DataRange, viewportSize As Double, viewportPosition As Double) As Double
        ' Inverse of GetViewportPositionFromValue. For example, bounds (10, 20), size 200 and
        ' position 100 give 15. A viewportSize of zero yields NaN or Infinity.
        Return bounds.Min + bounds.Range * (viewportPosition / viewportSize)
    End Function
End Module

End Namespace
