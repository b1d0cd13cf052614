' Converts angles between radians and degrees with stateless shared functions built on Math.PI.
Imports System.Math

Public NotInheritable Class SpatialUtility

    Public Shared Function RadiansToDegrees(ByVal radians As Double) As Double
        ' π radians gives 180.
        Return radians * (180 / PI)
    End Function

    Public Shared Function DegreestoRadians(ByVal degrees As Double) As Double
        Return degrees * (PI / 180)
    End Function

End Class
