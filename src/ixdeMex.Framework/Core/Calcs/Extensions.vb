Option Strict On

Namespace Core.Calcs
    Public Module Extensions

#Region "Extensions"

#Region "Statistical Methods"


#Region "Median"
        ''' <summary>
        ''' Calculates the median of the generic list.
        ''' </summary>

        <System.Runtime.CompilerServices.Extension()> _
        Public Function Median(Of T)(ByVal source As System.Collections.Generic.IEnumerable(Of T), ByVal selector As System.Func(Of T, Double)) As Double
            ' The query is deferred, so every Count and index re-runs selector and the sort;
            ' selector must return the same value on each call.
            Dim sourceValues = From obj In source Select selector(obj)
            Dim sourceList = From num In sourceValues Order By num
            ' Even count averages the two middle values: for {1, 2, 3, 4}, indexes 1 and 2 give (2
            ' + 3) / 2 = 2.5.
            If sourceList.Count Mod 2 = 0 Then
                'There are an even number of values in the list.
                Dim leftIndex = CInt(sourceList.Count / 2) - 1
                Dim rightIndex = leftIndex + 1
                Return (sourceList(leftIndex) + sourceList(rightIndex)) / 2
            Else
                'There is an odd number of values in the list
                Dim Index As Integer = CInt(Math.Ceiling(sourceList.Count / 2) - 1)
                ' Odd count: for 5 values, Ceiling(2.5) - 1 = 2 picks the middle element.
                Return sourceList(Index)
            End If
        End Function
        ''' <summary>
        ''' Calculates the median of the list
        ''' </summary>

        <System.Runtime.CompilerServices.Extension()> _
        Public Function Median(ByVal source As IEnumerable(Of Double)) As Double
            ' Same rule as the selector overload: {3, 1, 2} sorts to {1, 2, 3} and returns 2.
            Dim sourceList = From num In source Order By num

            If sourceList.Count Mod 2 = 0 Then
                'There are an even number of values in the list.
                Dim leftIndex As Integer = CType(sourceList.Count / 2, Integer) - 1
                Dim rightIndex As Integer = leftIndex + 1
                Return (sourceList(leftIndex) + sourceList(rightIndex)) / 2
            Else
                'There is an odd number of values in the list
                Dim Index As Integer = CType(Math.Ceiling(sourceList.Count / 2) - 1, Integer)
                Return sourceList(Index)
            End If
        End Function
#End Region

#Region "Standard Deviation"
        ''' <summary>
        ''' Returns the standard deviation of a generic list.
        ''' </summary>

        <System.Runtime.CompilerServices.Extension()> _
        Public Function StDev(Of T)(ByVal source As IEnumerable(Of T), ByVal selector As Func(Of T, Double)) As Double
            ' Population standard deviation, dividing by Count rather than Count - 1. For {2, 4,
            ' 4, 4, 5, 5, 7, 9} the mean is 5 and squared deviations sum to 32, so 32 / 8 = 4 and
            ' the result is 2.
            Dim res = From i In source Select selector(i)
            Dim sourceList = From num In res Order By num
            ' Average throws InvalidOperationException on an empty sequence, so empty input never
            ' reaches the division.
            Dim average As Double = sourceList.Average()
            Return Math.Sqrt(sourceList.Select(Function(ByVal val As Double) _
                (val - average) * (val - average)).Sum() / sourceList.Count())
        End Function
        ''' <summary>
        ''' Returns the standard deviation of a list.
        ''' </summary>

        <System.Runtime.CompilerServices.Extension()> _
        Public Function StDev(ByVal source As IEnumerable(Of Double)) As Double
            Dim sourceList = From num In source
            Dim average As Double = sourceList.Average()
            Return Math.Sqrt(sourceList.Select(Function(ByVal val As Double) _
                (val - average) * (val - average)).Sum() / sourceList.Count())
        End Function
        ''' <summary>
        ''' Returns the standard deviation of a list.
        ''' </summary>

        <System.Runtime.CompilerServices.Extension()> _
        Public Function StDev(ByVal source As IEnumerable(Of Single)) As Double
            Dim sourceList = From num In source
            ' The mean and squared deviations stay in Single; only the final square root is taken
            ' in Double.
            Dim average As Single = sourceList.Average()
            Return Math.Sqrt(sourceList.Select(Function(ByVal val As Single) _
                (val - average) * (val - average)).Sum() / sourceList.Count())
        End Function

#End Region

#End Region

#End Region


    End Module
End Namespace
