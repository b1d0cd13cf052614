Imports System.Math

Namespace Utilities
Public NotInheritable Class DoubleUtility

    ''' <summary>
    ''' Double Epsilon.
    ''' </summary>
    Public Const DBL_EPSILON As Double = 0.000000000000000222044604925031

    ''' <summary>
    ''' Determines if two double values are approx. equal (abs(value1-value2).
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function AreCloseOrNaN(ByVal value1 As Double, ByVal value2 As Double, Optional ByVal tolerance As Double = DoubleUtility.DBL_EPSILON) As Boolean

        ' Only two NaNs count as equal. A single NaN falls through, and AreClose returns False
        ' because every comparison with NaN is false.
        If Double.IsNaN(value1) AndAlso Double.IsNaN(value2) Then
            Return True
        End If

        Return AreClose(value1, value2, tolerance)
    End Function

    Public Shared Function AreClose(ByVal value1 As Double, ByVal value2 As Double, Optional ByVal tolerance As Double = DoubleUtility.DBL_EPSILON) As Boolean

        ' NOTE: Multplication is faster than division; HOWEVER, division is more accurate.

        If value1 = value2 Then
            Return True
        End If

        ' The tolerance scales with magnitude plus a floor of 10. With the default epsilon, two
        ' values near 1e6 get eps of about (2e6 + 10) * 2.22e-16, roughly 4.4e-10.
        Dim eps As Double = (Abs(value1) + Abs(value2) + 10.0!) * tolerance
        Dim delta As Double = value1 - value2

        Return ((-eps < delta) AndAlso (eps > delta))
    End Function

End Class

End Namespace
