' Extension methods that map between an axis's data values and viewport pixel positions, plus zoom
' operations that set CurrentExtents. Every mapping is linear over CurrentExtents. An axis that is
' vertical and not inverted, or horizontal and inverted, counts pixels from the Max end, so pixel
' 0 maps to CurrentExtents.Max. The Zoom overloads all end in Zoom(min, max), which clamps to
' ActualBounds before assigning. Invalid extents give Invalid or NaN instead of an exception.
Imports System.Runtime.CompilerServices

Namespace Charting

    Public Module IAxisExtensions

        <Extension()>
        Public Function GetDataRangeForViewport(axis As IAxis, viewportSize As Double, viewportStart As Double, viewportEnd As Double) As DataRange
            If Not axis.CurrentExtents.IsValid() OrElse Double.IsNaN(viewportStart) OrElse Double.IsNaN(viewportEnd) Then Return DataRange.Invalid

            Dim maxRange As Double = axis.CurrentExtents.Range
            ' Example: extents 0 to 100 over a 200-pixel viewport gives 0.5 value per pixel.
            Dim valuesPerPixel As Double = maxRange / viewportSize

            Dim startValue As Double = viewportStart * valuesPerPixel
            Dim endValue As Double = viewportEnd * valuesPerPixel

            Dim start, fin As Double
            ' On a flipped axis a larger pixel means a smaller value, so the pixel ends swap
            ' roles. Pixels 20 to 60 give values 10 to 30 and then the range 70 to 90, so start
            ' stays below fin.
            If (axis.IsVertical AndAlso Not axis.IsInverted) OrElse (axis.IsHorizontal AndAlso axis.IsInverted) Then
                start = axis.CurrentExtents.Min + (axis.CurrentExtents.Range - endValue)
                fin = axis.CurrentExtents.Min + (axis.CurrentExtents.Range - startValue)
            Else
                start = axis.CurrentExtents.Min + startValue
                fin = axis.CurrentExtents.Min + endValue
            End If

            Return New DataRange(start, fin)
        End Function

        <Extension()>
        Public Function GetViewportForDataRange(axis As IAxis, dataRange As DataRange, viewportSize As Double, Optional snapToPixels As Boolean = False) As DataRange
            If Not axis.CurrentExtents.IsValid() OrElse Not dataRange.IsValid Then Return DataRange.Invalid

            Dim start = axis.GetViewportPositionForValue(viewportSize, dataRange.Min, snapToPixels)
            Dim fin = axis.GetViewportPositionForValue(viewportSize, dataRange.Max, snapToPixels)
            ' On a flipped axis the Min value maps to the far pixel, so start can be larger than
            ' fin here.
            Return DataRange.FromValues(start, fin)
        End Function

        <Extension()>
        Public Function GetValueForViewportPosition(axis As IAxis, viewportSize As Double, viewportPosition As Double) As Double
            If Not axis.CurrentExtents.IsValid() Then Return Double.NaN

            Dim valuesPerPixel As Double = (axis.CurrentExtents.Max - axis.CurrentExtents.Min) / viewportSize
            Dim value As Double = viewportPosition * valuesPerPixel
            ' This is the inverse of GetViewportPositionForValue and uses the same flip rule.
            If (axis.IsVertical AndAlso Not axis.IsInverted) OrElse (axis.IsHorizontal AndAlso axis.IsInverted) Then
                Return axis.CurrentExtents.Min + (axis.CurrentExtents.Range - value)
            Else
                Return axis.CurrentExtents.Min + value
            End If
        End Function

        <Extension()>
        Public Function GetViewportPositionForValue(axis As IAxis, viewportSize As Double, value As Double, Optional snapToPixels As Boolean = False) As Double
            If Not axis.CurrentExtents.IsValid() Then Return Double.NaN

            ' Extents 0 to 100 over 200 pixels put value 25 at pixel 50, or at pixel 150 after the
            ' flip below.
            Dim result As Double = viewportSize * ((value - axis.CurrentExtents.Min) / axis.CurrentExtents.Range)
            If (axis.IsVertical AndAlso Not axis.IsInverted) OrElse (axis.IsHorizontal AndAlso axis.IsInverted) Then
                result = viewportSize - result
            End If
            ' Math.Round rounds midpoints to even by default, so 2.5 becomes 2.
            If snapToPixels Then result = Math.Round(result)

            Return result
        End Function

        <Extension()>
        Public Function IsHorizontal(axis As IAxis) As Boolean
            Return axis.Position = AxisPosition.Top OrElse axis.Position = AxisPosition.Bottom
        End Function

        <Extension()>
        Public Function IsVertical(axis As IAxis) As Boolean
            Return axis.Position = AxisPosition.Left OrElse axis.Position = AxisPosition.Right
        End Function

        <Extension()>
        Public Function IsZoomedToExtents(axis As IAxis) As Boolean
            ' This compares by DataRange equality, and invalid ActualBounds become
            ' DataRange.Invalid first.
            Return axis.CurrentExtents = axis.ActualBounds.ToDataRange
        End Function

        <Extension()>
        Public Sub ZoomToExtents(axis As IAxis)
            axis.CurrentExtents = axis.ActualBounds.ToDataRange
        End Sub

        <Extension()>
        Public Sub Zoom(axis As IAxis, viewportSize As Double, viewportStart As Double, viewportEnd As Double)
            Dim range = axis.GetDataRangeForViewport(viewportSize, viewportStart, viewportEnd)
            Dim min As Double = range.Min
            Dim max As Double = range.Max

            ' An invalid mapped range leaves CurrentExtents unchanged.
            If range.IsValid Then
                axis.Zoom(min, max)
            End If
        End Sub

        <Extension()>
        Public Sub Zoom(axis As IAxis, startPos As Double, endPos As Double)
            ' sanity checks
            startPos = Math.Max(startPos, axis.ActualBounds.MinValue)
            ' The clamp keeps zooming and panning inside ActualBounds, so zooming out stops at the
            ' axis bounds.
            endPos = Math.Min(endPos, axis.ActualBounds.MaxValue)

            axis.CurrentExtents = New DataRange(startPos, endPos)
        End Sub

        <Extension()>
        Public Sub ZoomAtCenter(axis As IAxis, scale As Double)
            ' Zooms about the midpoint of the current view; a scale below 1 zooms in and a scale
            ' above 1 zooms out.
            axis.ZoomAt(scale, (axis.CurrentExtents.Min + axis.CurrentExtents.Max) / 2)
        End Sub

        <Extension()>
        Public Sub ZoomAt(axis As IAxis, scale As Double, viewportSize As Double, viewportZoomCenter As Double)
            ' This is the same pixel-to-value conversion as GetValueForViewportPosition, written
            ' inline.
            Dim valuesPerPixel As Double = axis.CurrentExtents.Range / viewportSize
            Dim value As Double = viewportZoomCenter * valuesPerPixel
            Dim zoomCenter As Double
            If (axis.IsVertical AndAlso Not axis.IsInverted) OrElse (axis.IsHorizontal AndAlso axis.IsInverted) Then
                zoomCenter = axis.CurrentExtents.Min + (axis.CurrentExtents.Range - value)
            Else
                zoomCenter = axis.CurrentExtents.Min + value
            End If

            axis.ZoomAt(scale, zoomCenter)
        End Sub

        <Extension()>
        Public Sub ZoomAt(axis As IAxis, scale As Double, zoomCenter As Double)
            ' Each side's distance from the center is scaled, so the center keeps its relative
            ' place. Extents 0 to 100 with center 40 and scale 0.5 give 20 to 70 before the clamp
            ' in Zoom.
            Dim start As Double = zoomCenter - (zoomCenter - axis.CurrentExtents.Min) * scale
            Dim [end] As Double = zoomCenter + (axis.CurrentExtents.Max - zoomCenter) * scale

            axis.Zoom(start, [end])
        End Sub
    End Module
End Namespace
