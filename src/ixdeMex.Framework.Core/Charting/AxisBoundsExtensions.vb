' Extension helpers that turn an AxisBounds into a DataRange, a pixel length per step, or the
' sequence of tick values. Invalid bounds give DataRange.Invalid or an empty sequence, and a zero
' range or step gives a zero interval size.
Imports System.Runtime.CompilerServices

Namespace Charting

    Public Module AxisBoundsExtensions

        <Extension()>
        Public Function ToDataRange(bounds As AxisBounds) As DataRange
            If Not bounds.IsValid() Then Return DataRange.Invalid

            Return New DataRange(bounds.MinValue, bounds.MaxValue)
        End Function

        <Extension()>
        Public Function GetIntervalSize(bounds As AxisBounds, viewportSize As Double) As Double
            If bounds.Range = 0 OrElse bounds.StepSize = 0 Then
                Return 0
            Else
                ' The step's share of the range, scaled to pixels: a 500-pixel viewport with
                ' StepSize 10 over Range 100 gives 50 pixels per step.
                Return viewportSize * (bounds.StepSize / bounds.Range)
            End If
        End Function

        <Extension()>
        Public Iterator Function GetIntervalValues(bounds As AxisBounds) As IEnumerable(Of Double)
            If bounds.IsValid() Then
                Dim x = bounds.MinValue
                Do While x < bounds.MaxValue
                    Yield x
                    x += bounds.StepSize
                Loop

                ' Max is yielded after the loop even when it is not a step multiple, so min 0, max
                ' 25, step 10 gives 0, 10, 20, 25.
                Yield bounds.MaxValue
            End If
        End Function
    End Module

End Namespace
