Namespace Utilities
    ''' <summary>
    ''' 连续性碎片软件内部常用数学算法集合类
    ''' </summary>
    Public NotInheritable Class MathHelper
        'Prevents a default instance of the MathHelper class from being created.
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Smallest positive x for which 1.0 + x differs from 1.0.
        ''' </summary>
        Private Const DBL_EPSILON As Double = 2.220446049250313E-16

        ''' <summary>
        ''' Compares doubles by an epsilon.
        ''' </summary>
        Public Shared Function AreClose(ByVal value1 As Double, ByVal value2 As Double) As Boolean
            'in case they are Infinities (then epsilon check does not work)
            If value1 = value2 Then
                Return True
            End If
            ' This computes (|value1-value2| / (|value1| + |value2| + 10.0)) < DBL_EPSILON
            Dim eps As Double = (Math.Abs(value1) + Math.Abs(value2) + 10.0) * DBL_EPSILON
            Dim delta As Double = value1 - value2
            Return (-eps < delta) AndAlso (eps > delta)
        End Function

        ''' <summary>
        ''' Returns whether or not the double is "close" to 0. Same as AreClose(double, 0),
        ''' but this is faster.
        ''' </summary>
        Public Shared Function IsZero(ByVal value As Double) As Boolean
            ' This is an absolute test. AreClose(x, 0) allows about 10 * DBL_EPSILON, so 1e-15
            ' passes AreClose against 0 but fails here.
            Return Math.Abs(value) < DBL_EPSILON
        End Function

        ''' <summary>
        ''' Returns whether or not the double is "close" to 1. Same as AreClose(double, 1),
        ''' but this is faster.
        ''' </summary>
        Public Shared Function IsOne(ByVal value As Double) As Boolean
            Return Math.Abs(value - 1.0) < DBL_EPSILON
        End Function

        ''' <summary>
        ''' Compares two double precision floating point numbers using the epsilon value.
        ''' </summary>
        Public Shared Function LessThan(ByVal value1 As Double, ByVal value2 As Double) As Boolean
            ' Values within the AreClose tolerance are never less or greater than each other, only
            ' close.
            Return (value1 < value2) AndAlso Not AreClose(value1, value2)
        End Function

        ''' <summary>
        ''' Compares two double precision floating point numbers using the epsilon value.
        ''' </summary>
        Public Shared Function GreaterThan(ByVal value1 As Double, ByVal value2 As Double) As Boolean
            Return (value1 > value2) AndAlso Not AreClose(value1, value2)
        End Function

        ''' <summary>
        ''' Compares two double precision floating point numbers using the epsilon value.
        ''' </summary>
        Public Shared Function LessThanOrClose(ByVal value1 As Double, ByVal value2 As Double) As Boolean
            Return (value1 < value2) OrElse AreClose(value1, value2)
        End Function

        ''' <summary>
        ''' Compares two double precision floating point numbers using the epsilon value.
        ''' </summary>
        Public Shared Function GreaterThanOrClose(ByVal value1 As Double, ByVal value2 As Double) As Boolean
            Return (value1 > value2) OrElse AreClose(value1, value2)
        End Function

        Public Shared Function Lerp(ByVal value1 As Double, ByVal value2 As Double, ByVal amount As Double) As Double
            ' amount is not clamped. 0 gives value1, 1 gives value2, and values outside 0..1
            ' extrapolate. Lerp(10, 20, 0.25) = 12.5.
            Return ((1.0 - amount) * value1) + (amount * value2)
        End Function

        Public Shared Function Lerp(ByVal value1 As Byte, ByVal value2 As Byte, ByVal amount As Double) As Byte
            ' Only the upper end is clamped. Convert.ToByte rounds halves to even, so 12.5 gives
            ' 12, and a negative result such as Lerp(0, 255, -0.1) = -25.5 throws
            ' OverflowException.
            Return Convert.ToByte(Math.Min(Lerp(CDbl(value1), CDbl(value2), amount), 255.0))
        End Function

        ''' <summary>
        ''' 标准差
        ''' </summary>
        Public Shared Function StandardDeviation(values As IEnumerable(Of Double)) As Double
            ' Population deviation, dividing by n. An empty sequence throws
            ' InvalidOperationException from Average, and values is enumerated twice. For {2, 4}
            ' the mean is 3 and the result is 1.
            Dim average As Double = values.Average()
            Return Math.Sqrt(values.Average(Function(x) Math.Pow(x - average, 2)))
        End Function
    End Class
End Namespace
