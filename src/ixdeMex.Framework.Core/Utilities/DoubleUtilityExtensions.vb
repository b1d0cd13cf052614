Imports System.Math
Imports System.Runtime.CompilerServices

Namespace Utilities

''' <summary>
''' DoubleUtility extension methods.
''' </summary>
Public Module DoubleUtilityExtensions

    ''' <summary>
    ''' Indicates whether the value can not be represented as a number.
    ''' </summary>
    <Extension()>
    Public Function IsNan(target As Double) As Boolean
        Return Double.IsNaN(target)
    End Function

    ''' <summary>
    ''' Indicates if the value is zero or NaN.
    ''' </summary>
    <Extension()>
    Public Function IsNanOrZero(target As Double) As Boolean
        ' Negative zero also returns True, since -0.0 = 0.0 holds.
        Return Double.IsNaN(target) OrElse target = 0.0
    End Function
End Module

End Namespace
