''' <summary>
''' Computes running trend indicators over a sequence of doubles, each as a lazy iterator that
''' yields one output per input. NaN inputs leave the state unchanged but still produce an output:
''' the previous result, or NaN before the first real value. Windowed calculators keep a ring buffer
''' of period slots, indexed by count Mod period. During warm-up they return an average over the
''' values seen so far. STDEV walks the input itself while also walking the SMA of the same input,
''' so the input must give the same values when enumerated twice.
''' </summary>
Public Class TrendCalculators
#Region "Private Constructors"

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Public Methods"

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function WMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        ' divs is a ring buffer of the raw window values; the slot about to be overwritten holds
        ' the oldest value.
        Dim divs As Double() = New Double(period - 1) {}
        Dim iDivs As Integer = 0
        Dim lastNumerator As Double = Double.NaN
        Dim lastSum As Double = Double.NaN
        Dim lastDenominator As Double = Double.NaN
        Dim lastWMA As Double = Double.NaN
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                Dim iDiv As Integer = iDivs Mod period
                If (iDivs = 0) Then
                    lastDenominator = 1
                    Dim numeratorBuf As Double = value
                    lastNumerator = value
                    Dim sumBuf As Double = numeratorBuf
                    lastSum = sumBuf
                    Dim wMABuf As Double = sumBuf
                    lastWMA = wMABuf
                ElseIf (iDivs < period) Then
                    ' After k values the denominator is 1+2+...+k = k(k+1)/2, and it stays at
                    ' period(period+1)/2 once the window is full.
                    lastDenominator += iDivs + 1
                    lastSum += value
                    lastNumerator += (iDivs + 1) * value
                    lastWMA = lastNumerator / lastDenominator
                Else
                    ' Sliding the window lowers every old weight by one, which subtracts the old
                    ' window sum, and adds the new value at the top weight. lastSum must still be
                    ' the old sum here, so it is updated only afterwards. Example with period 3
                    ' and values 1,2,3: numerator 14, sum 6, denominator 6. The next value 4 gives
                    ' 14+12-6=20, which is 2+6+12, so the WMA is 20/6.
                    lastNumerator = lastNumerator + period * value - lastSum
                    lastWMA = lastNumerator / lastDenominator
                    lastSum = lastSum + value - divs(iDiv)
                End If

                divs(iDiv) = value
                iDivs += 1
            End If

            Yield lastWMA
        Next
    End Function

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function EMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        Dim count As Integer = 0
        Dim last As Double = Double.NaN
        Dim multiplier As Double = 2 / (1 + period)
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                If (count < period) Then
                    ' Until period values are seen, the result is the plain average so far, which
                    ' seeds the exponential step. Example with period 3 (multiplier 0.5): 2,4,6
                    ' give 2,3,4, and then 8 gives 6.
                    last = If(Double.IsNaN(last), value, (last * count + value) / (count + 1))
                Else
                    last = (value - last) * multiplier + last
                End If

                count += 1
            End If

            Yield last
        Next
    End Function

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function MMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        Dim count As Integer = 0
        Dim last As Double = Double.NaN
        ' This works like EMA but with smoothing factor 1/period, so each new value moves the
        ' result less. For period 4 the factor is 0.25, against 0.4 for EMA.
        Dim divisor As Double = 1 / period
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                If (count < period) Then
                    last = If(Double.IsNaN(last), value, (last * count + value) / (count + 1))
                Else
                    last = (value - last) * divisor + last
                End If

                count += 1
            End If

            Yield last
        Next
    End Function

    Public Shared Iterator Function CMA(sequence As IEnumerable(Of Double)) As IEnumerable(Of Double)
        Dim last As Double = Double.NaN
        Dim count As Integer = 0
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                ' Multiplying the mean by count restores the previous sum before the new value is
                ' added, giving a mean over every non-NaN value so far.
                last = If(Double.IsNaN(last), value, (last * count + value) / (count + 1))
                count += 1
            End If

            Yield last
        Next
    End Function

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function SMA(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        Dim divs As Double() = New Double(period - 1) {}
        Dim iDivs As Integer = 0
        Dim lastSum As Double = Double.NaN
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                ' The buffer stores each value already divided by period, so a full window's mean
                ' slides by adding the new share and removing the oldest share.
                Dim divBuf As Double = value / period
                Dim iDiv As Integer = iDivs Mod period
                If (iDivs < period) Then
                    ' lastSum holds a mean, not a sum; during warm-up it is the average of the
                    ' iDivs+1 values seen. Example with period 2: 4,6,8 give 4, 5, then 5+4-2=7.
                    lastSum = If(Double.IsNaN(lastSum), value, (lastSum * iDivs + value) / (iDivs + 1.0))
                Else
                    lastSum = lastSum + divBuf - divs(iDiv)
                End If

                divs(iDiv) = divBuf
                iDivs += 1
            End If

            Yield lastSum
        Next
    End Function

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function MovingSum(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        Dim divs As Double() = New Double(period - 1) {}
        Dim iDivs As Integer = 0
        Dim lastSum As Double = Double.NaN
        For Each value In sequence
            If (Not Double.IsNaN(value)) Then
                Dim iDiv As Integer = iDivs Mod period
                Dim divBuf As Double = value
                If (iDivs < period) Then
                    ' During warm-up this is the partial sum of the values so far; once the window
                    ' is full, each step adds the new value and drops the oldest.
                    lastSum = If(Double.IsNaN(lastSum), divBuf, lastSum + divBuf)
                Else
                    lastSum = lastSum + divBuf - divs(iDiv)
                End If

                divs(iDiv) = divBuf
                iDivs += 1
            End If

            Yield lastSum
        Next
    End Function

    'Vorsicht! Alle laufenden Trendkalkulatoren müssen wegen Division durch 0 bei einer Periode starten.
    Public Shared Iterator Function STDEV(sequence As IEnumerable(Of Double), period As Integer) As IEnumerable(Of Double)
        ' Both enumerators advance together, and SMA yields one value per input, NaN included, so
        ' subEnumerator.Current always belongs to the same position as enum0.Current.
        Using subEnumerator As IEnumerator(Of Double) = TrendCalculators.SMA(sequence, period).GetEnumerator(), enum0 As IEnumerator(Of Double) = sequence.GetEnumerator()
        Dim buffer As Double() = New Double(period - 1) {}
        Dim idx As Integer = 0
        Dim lastDev As Double = Double.NaN
        Do While (enum0.MoveNext() AndAlso subEnumerator.MoveNext())
            If (Double.IsNaN(enum0.Current)) Then
                Yield lastDev
                Continue Do
            End If

            ' Only non-NaN values enter the buffer, and idx counts them.
            buffer(idx Mod period) = enum0.Current
            idx += 1
            Dim sum As Double = 0
            ' With fewer than period values only the first idx slots are filled; from idx = period
            ' on, the whole buffer is the current window.
            If (idx < period) Then
                Dim idx2 As Integer = 0
                For i As Integer = 0 To idx - 1
                    Dim diff As Double = subEnumerator.Current - buffer(i)
                    sum += diff * diff
                    idx2 += 1
                Next
                lastDev = Math.Sqrt(sum / idx2)
                Yield lastDev
            Else
                For i As Integer = 0 To period - 1
                    Dim diff As Double = subEnumerator.Current - buffer(i)
                    sum += diff * diff
                Next
                ' This is a population standard deviation: squared deviations from the window mean
                ' are divided by the count, not by count minus one.
                lastDev = Math.Sqrt(sum / period)
                Yield lastDev
            End If
        Loop
        End Using
    End Function

#End Region

End Class
