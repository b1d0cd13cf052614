Option Strict On

Namespace Charting
    ''' <summary>
    ''' Stateless helpers that each turn a Double sequence into one output value per input value.
    ''' Results are produced lazily, so argument errors only surface when the result is enumerated.
    ''' </summary>
    Public Class TrendCalculators
        ''' <summary>
        ''' Only shared members are exposed, so instances are never created.
        ''' </summary>
        Private Sub New()

        End Sub


        ''' <summary>
        '''      Implement a weighted moving (average) based on a generic IEnumerable(Of Double).
        '''      WMA stands for Weighted Moving Average
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function WMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            Dim buffer As Double(), bsum As Double, wsum As Double, rsum As Double, ravg As Double
            Dim index = 0

            ' Period must be at least 1. With 0, the index Mod period below throws
            ' DivideByZeroException on the first non-NaN value.
            buffer = New Double(period - 1) {}
            wsum = Double.NaN
            rsum = Double.NaN
            bsum = Double.NaN
            ravg = Double.NaN
            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    Dim bindex = index Mod period

                    If index = 0 Then
                        bsum = 1
                        wsum = data
                        rsum = data
                        ravg = wsum
                    ElseIf index < period Then
                        ' Weights run 1, 2, 3 and so on during warm-up. Once the window is full,
                        ' bsum stays at period*(period+1)/2, e.g. 6 for period 3.
                        bsum += Convert.ToDouble(index + 1)
                        wsum += data
                        rsum += Convert.ToDouble(index + 1) * data
                        ravg = rsum / bsum
                    Else
                        ' Every weight drops by one, which removes the oldest value (weight 1),
                        ' and the new value gets weight period. Example, period 3, window 1,2,3:
                        ' rsum 14, wsum 6. Adding 4 gives 14 + 12 - 6 = 20 = 2*1 + 3*2 + 4*3.
                        rsum = rsum + Convert.ToDouble(period) * data - wsum
                        ravg = rsum / bsum
                        ' Must run after the rsum update, which needs the window sum before the
                        ' oldest value is replaced.
                        wsum = wsum + data - buffer(bindex)
                    End If

                    buffer(bindex) = data
                    index += 1
                End If
                ' A NaN input repeats the last result, or yields NaN before the first valid value,
                ' so output stays aligned with input.
                Yield ravg
            Next
        End Function


        ''' <summary>
        '''      Implement an Exponential Moving Average (EMA) based on a generic IEnumerable(Of Double).
        '''      EMA gives more weight to recent values
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function EMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            Dim index = 0, prev As Double
            Dim weight = 2 / (1 + Convert.ToDouble(period))

            prev = Double.NaN
            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    ' The first period valid values are seeded with their plain cumulative mean.
                    ' After that the weight 2/(period+1) applies, e.g. 0.5 for period 3.
                    If index < period Then
                        prev = If(Double.IsNaN(prev),
                                    data,
                                    (prev * Convert.ToDouble(index) + data) / Convert.ToDouble(index + 1)
                                 )
                    Else
                        prev = (data - prev) * weight + prev
                    End If
                    index += 1
                End If
                Yield prev
            Next
        End Function


        ''' <summary>
        '''      Implement a modified moving (average) based on a generic IEnumerable(Of Double).
        '''      MMA gives less weight to recent values
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function MMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            Dim index = 0, prev As Double
            ' For period 4 the weight is 0.25, against 0.4 for EMA, so new values move the result
            ' less.
            Dim weight = 1 / Convert.ToDouble(period)

            prev = Double.NaN
            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    If index < period Then
                        prev = If(Double.IsNaN(prev),
                                    data,
                                    (prev * Convert.ToDouble(index) + data) / Convert.ToDouble(index + 1)
                                 )
                    Else
                        prev = (data - prev) * weight + prev
                    End If
                    index += 1
                End If
                Yield prev
            Next
        End Function


        ''' <summary>
        '''      Implement a full cummulative moving (average) based on a generic IEnumerable(Of Double).
        '''      CMA does consider the entire set of historic data
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function CMA(sequence As IEnumerable(Of Double)) As IEnumerable(Of Double)
            Dim prev = Double.NaN
            Dim index = 0

            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    ' Running mean of all valid values so far. Index counts only non-NaN inputs.
                    prev = If(Double.IsNaN(prev),
                                data,
                                (prev * Convert.ToDouble(index) + data) / Convert.ToDouble(index + 1)
                             )
                    index += 1
                End If
                Yield prev
            Next
        End Function


        ''' <summary>
        '''      Implement a moving (average) based on a generic IEnumerable(Of Double).
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function SMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            Dim buffer As Double(), index = 0, prev As Double

            buffer = New Double(period - 1) {}
            prev = Double.NaN
            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    ' The buffer keeps each value already divided by period, so the full-window
                    ' mean moves by adding the new share and dropping the oldest. Example, period
                    ' 4, values 2,4,6,8: the mean is 5. Adding 10 gives 5 + 2.5 - 0.5 = 7.
                    Dim pavg = data / Convert.ToDouble(period)
                    Dim bindex = index Mod period

                    ' At the end of warm-up the cumulative mean equals the sum of the buffered
                    ' shares, so the sliding update can take over.
                    If index < period Then
                        prev = If(Double.IsNaN(prev),
                                    data,
                                    (prev * Convert.ToDouble(index) + data) /
                                    (Convert.ToDouble(index) + 1)
                                 )
                    Else
                        prev = prev + pavg - buffer(bindex)
                    End If

                    buffer(bindex) = pavg
                    index += 1
                End If
                Yield prev
            Next
        End Function


        ''' <summary>
        '''      Implements a rolling sum over the specified period
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function MovingSum(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            Dim buffer As Double(), index = 0, prev As Double

            buffer = New Double(period - 1) {}
            prev = Double.NaN
            For Each data As Double In sequence
                If Not Double.IsNaN(data) Then
                    Dim bdata = data
                    Dim bindex = index Mod period

                    If index < period Then
                        prev = If(Double.IsNaN(prev),
                                    bdata,
                                    prev + bdata
                                 )
                    Else
                        prev = prev + bdata - buffer(bindex)
                    End If

                    buffer(bindex) = bdata
                    index += 1
                End If
                Yield prev
            Next
        End Function


        ''' <summary>
        '''      Implement a moving Standard Deviation based on a generic IEnumerable(Of Double).
        ''' </summary>
        ''' <param name="sequence">Any Linq to Object IEnumerable(Of Double) sequence or set</param>
        ''' <param name="period">The period to consider</param>
        ''' <returns>A normal IEnumerable of Double, ready to chain to other IEnumerable(Of Double) source</returns>
        Public Shared Iterator Function STDEV(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
            ' The sequence is enumerated twice, here and below, so it must yield the same values
            ' on each pass.
            Using avg = TrendCalculators.SMA(sequence, period).GetEnumerator, arr = sequence.GetEnumerator
            Dim buffer As Double() = New Double(period - 1) {}
            Dim index = 0
            Dim last = Double.NaN

            While arr.MoveNext AndAlso avg.MoveNext
                Dim result As Double

                If Double.IsNaN(arr.Current) Then
                    Yield last
                    Continue While
                End If

                buffer(index Mod period) = arr.Current
                index += 1
                result = 0
                If index < period Then
                    Dim icount = 0

                    For i = 0 To index - 1
                        Dim ideviation = avg.Current - buffer(i)

                        result += ideviation * ideviation
                        icount += 1
                    Next
                    ' Population deviation: divides by the count of values seen, not count - 1,
                    ' and measures from the moving average at the same point.
                    last = Math.Sqrt(result / Convert.ToDouble(icount))
                    Yield last
                Else
                    Dim ideviation As Double

                    For i = 0 To period - 1
                        ideviation = avg.Current - buffer(i)
                        result += ideviation * ideviation
                    Next
                    last = Math.Sqrt(result / Convert.ToDouble(period))
                    Yield last
                End If
            End While
            End Using
        End Function


    End Class
End Namespace
