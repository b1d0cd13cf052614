Namespace Charting

    ''' <summary>
    ''' Shared helpers only. The private constructor prevents instances.
    ''' </summary>
    Public NotInheritable Class AxisUtility
        Private Sub New()
        End Sub


        ''' <summary>
        ''' function to calculate axes intervals, independant of the axes object itself
        ''' Return value is start tick position and the step size
        ''' the first return value is lowerbound
        ''' </summary>
        ''' <param name="range">The range.</param>
        ''' <param name="numIntervals">The num intervals.</param>
        Public Shared Function CalculateIntervals(ByVal range As DataRange, ByVal numIntervals As Integer) As AxisBounds

            ' The step is an exact division and is not rounded. For example, 0..10 with 4
            ' intervals gives a step of 2.5.
            If Not range.IsValid() OrElse numIntervals = 0 Then Return AxisBounds.Invalid

            Dim stepSize As Double = range.Range / numIntervals
            Return New AxisBounds(range.Min, range.Max, stepSize)

        End Function

        ''' <summary>
        ''' Calculates tick interval 'nice' numbers for Axis, adjusting value range so the bottom and top are nice numbers
        ''' </summary>
        ''' <param name="range">The range.</param>
        ''' <param name="numIntervals">The num intervals.</param>
        Public Shared Function CalculateIntervalsWithPadding(ByVal range As DataRange, ByVal numIntervals As Integer) As AxisBounds

            If Not range.IsValid() Then Return AxisBounds.Invalid

            Dim currentMin As Double = range.Min
            Dim currentMax As Double = range.Max
            Dim currentRange As Double = range.Range

            Dim stepSize As Double = 1

            Dim boundsFound As Boolean = False
            Dim iteration As Integer = 0
            While Not boundsFound

                iteration += 1
                If iteration > 5 Then Exit While ' looks like recursive loop

                ' On each retry the range is widened from the snapped min, so the next step can
                ' grow. After 5 attempts the last result is returned, even if it does not cover
                ' the range.
                stepSize = CalcStepSize(currentRange, numIntervals)

                ' VB Mod on Double keeps the sign of the dividend, so a negative remainder is
                ' shifted up. For example, -3 Mod 5 gives -3, which becomes 2, so the min becomes
                ' -5.
                Dim stepRemainder As Double = currentMin Mod stepSize

                If stepRemainder < 0 Then
                    stepRemainder += stepSize
                End If

                currentMin -= stepRemainder
                ' For example, 3..47 with 5 intervals gives step 10, min 0 and max 50, which
                ' covers the range on the first pass.
                currentMax = currentMin + numIntervals * stepSize

                ' Test the new range
                If currentMin <= range.Min AndAlso currentMax >= range.Max Then
                    ' OK, we have a good range, stop
                    boundsFound = True
                Else
                    ' Odd, the bounds aren't working, reset them and do it again
                    currentRange = range.Max - currentMin
                End If
            End While

            Return New AxisBounds(currentMin, currentMax, stepSize)
        End Function

        ''' <summary>
        ''' Calculates tick interval 'nice' numbers for Axis, adjusting value range so the bottom and top are nice numbers
        ''' </summary>
        ''' <param name="range">The range.</param>
        ''' <param name="numIntervals">The num intervals.</param>
        Public Shared Function CalculateTopDownIntervalsWithPadding(ByVal range As DataRange, ByVal numIntervals As Integer) As AxisBounds

            If Not range.IsValid() Then Return AxisBounds.Invalid

            Dim currentMin As Double = range.Min
            Dim currentMax As Double = range.Max
            Dim currentRange As Double = range.Range

            Dim stepSize As Double = 1

            Dim boundsFound As Boolean = False
            Dim iteration As Integer = 0
            While Not boundsFound

                iteration += 1
                If iteration > 5 Then Exit While ' looks like recursive loop

                stepSize = CalcStepSize(currentRange, numIntervals)

                Dim stepMod As Double

                ' Snaps the max up to a multiple of the step, then derives the min from the max.
                ' For example, 47 with step 10 has remainder 7, so the max becomes 50 and 5
                ' intervals give a min of 0.
                stepMod = currentMax Mod stepSize
                If stepMod > 0 Then
                    stepMod = stepSize - stepMod
                ElseIf stepMod < 0 Then
                    stepMod = -stepMod
                End If

                currentMax += stepMod
                currentMin = currentMax - numIntervals * stepSize

                ' Test the new range
                If currentMin <= range.Min AndAlso currentMax >= range.Max Then
                    ' OK, we have a good range, stop
                    boundsFound = True
                Else
                    ' Odd, the bounds aren't working, reset them and do it again
                    currentRange = currentMax - range.Min
                End If
            End While

            Return New AxisBounds(currentMin, currentMax, stepSize)
        End Function

        ''' <summary>
        ''' Math.Round uses banker's rounding, so adding 0.5 mostly rounds the leading digit up. For
        ''' example, 2.2 gives 3 and a step of 5, where AxisScale.CalcStepSize would give 2.
        ''' </summary>
        Public Shared Function CalcStepSize(ByVal range As Double, ByVal targetSteps As Double) As Double
            ' Calculate an initial guess at step size
            Dim tempStep As Double = range / targetSteps

            ' Get the magnitude of the step size
            Dim mag As Double = Math.Floor(Math.Log10(tempStep))
            Dim magPow As Double = 10.0 ^ mag

            ' Calculate most significant digit of the new step size
            Dim magMsd As Double = Math.Round(tempStep / magPow + 0.5)

            ' promote the MSD to either 1, 2, or 5
            If magMsd > 5.0 Then
                magMsd = 10.0
            ElseIf magMsd > 2.0 Then
                magMsd = 5.0
            ElseIf magMsd > 1.0 Then
                magMsd = 2.0
            End If

            CalcStepSize = magMsd * magPow
        End Function

        ''' <summary>
        ''' Ceiling keeps step times maxSteps at or above the range, so the step count never exceeds
        ''' maxSteps. For example, 44 over 5 gives 8.8, which becomes 10.
        ''' </summary>
        Public Shared Function CalcBoundedStepSize(ByVal range As Double, ByVal maxSteps As Double) As Double
            ' Calculate an initial guess at step size
            Dim tempStep As Double = range / maxSteps

            ' Get the magnitude of the step size
            Dim mag As Double = Math.Floor(Math.Log10(tempStep))
            Dim magPow As Double = 10.0 ^ mag

            ' Calculate most significant digit of the new step size
            Dim magMsd As Double = Math.Ceiling(tempStep / magPow)

            ' promote the MSD to either 1, 2, or 5
            If magMsd > 5.0 Then
                magMsd = 10.0
            ElseIf magMsd > 2.0 Then
                magMsd = 5.0
            ElseIf magMsd > 1.0 Then
                magMsd = 2.0
            End If

            Return magMsd * magPow
        End Function

        ''' <summary>
        ''' Compares the step and twice the step after the separator and returns the first differing
        ''' index, where index 0 is the separator itself. For example, 0.25 against 0.5 gives 1.
        ''' Whole-number steps and NaN give 0.
        ''' </summary>
        Public Shared Function GetDecimalChangePos(stepSize As Double, decimalSeparator As String) As Integer
            Dim decimalChangePos As Integer = 0

            If Not Double.IsNaN(stepSize) Then

                Dim val1 As Double = stepSize
                Dim val2 As Double = stepSize * 2.0


                Dim firstVal As String = val1.ToString("F20")
                Dim secondVal As String = val2.ToString("F20")

                ' The F20 text follows the current culture, so decimalSeparator must match it. If
                ' the separator is not found, IndexOf gives -1 and Substring throws
                ' ArgumentOutOfRangeException.
                Dim strVal1 As String = firstVal.Substring(firstVal.IndexOf(decimalSeparator))
                Dim strVal2 As String = secondVal.Substring(secondVal.IndexOf(decimalSeparator))

                If Not strVal1 = strVal2 Then
                    For i As Integer = 0 To strVal1.Length - 1
                        If Not strVal1(i) = strVal2(i) Then
                            decimalChangePos = i
                            Exit For
                        End If
                    Next
                End If
            End If

            Return decimalChangePos
        End Function


        ''' <summary>
        ''' Returns the largest multiple of stepSize at or below rawVal. For example, 7 with step 5
        ''' gives 5 and -3 gives -5. A step of 0 gives NaN.
        ''' </summary>
        Public Shared Function FindNextTickBelow(ByVal rawVal As Double, ByVal stepSize As Double) As Double
            Dim remainder As Double = rawVal Mod stepSize
            If remainder < 0 Then remainder += stepSize

            Dim tickSlot As Double = rawVal - remainder
            Return tickSlot
        End Function

        ''' <summary>
        ''' Finds the Formatter required to the specified stepsize. Format: F1 - F20.
        ''' </summary>
        ''' <param name="stepSize">Size of the step.</param>
        ''' <param name="decimalSeparator">Decimal separator.</param>
        Public Shared Function GetFormatter(stepSize As Double, decimalSeparator As String) As String
            ' The number of decimals runs to the first non-zero digit after the separator, so 0.05
            ' gives F2. Whole-number steps and NaN return Nothing.
            Dim formatter As String = Nothing

            If Not Double.IsNaN(stepSize) Then

                Dim val1 As Double = stepSize
                Dim firstVal As String = val1.ToString("F20")

                Dim decimalSeparatorPos As Integer = firstVal.IndexOf(decimalSeparator)

                Dim decimals As String = firstVal.Substring(decimalSeparatorPos + 1)

                For j As Integer = 0 To decimals.Length - 1
                    If decimals(j) <> "0"c Then
                        formatter = String.Format("F{0}", (j + 1).ToString())
                        Exit For
                    End If
                Next
            End If
            Return formatter
        End Function

    End Class
End Namespace
