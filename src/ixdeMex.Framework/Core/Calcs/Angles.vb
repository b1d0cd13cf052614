' Computes a bearing from north and east differences as radians clockwise from north, in the range
' 0 to under 2π. It also folds any angle back into that range by adding or removing whole turns.
Namespace Core.Calcs
    Public Class Angles

        Public Shared Function CalculateAzimuth(ByVal dN As Double, ByVal dE As Double) As Double
            Dim Azimuth As Double

            ' Cases are tested in order on the signs of dN and dE, so each combination lands in
            ' one branch. For example, dN = 1, dE = -1 gives 3π/2 + Atan(1) = 7π/4 (315°), and
            ' zero differences give 0.
            Select Case True
                Case (dE = 0.0 And dN = 0.0)
                    Azimuth = 0.0
                Case (dE = 0.0 And dN > 0.0)
                    Azimuth = 0.0
                Case (dE > 0.0 And dN > 0.0)
                    Azimuth = System.Math.Atan(dE / dN)
                Case (dN = 0.0 And dE > 0.0)
                    Azimuth = System.Math.PI / 2
                Case (dE > 0.0 And dN < 0.0)
                    Azimuth = System.Math.Atan(System.Math.Abs(dN) / dE) + System.Math.PI / 2
                Case (dE = 0.0 And dN < 0.0)
                    Azimuth = System.Math.PI
                Case (dE < 0.0 And dN < 0.0)
                    Azimuth = System.Math.Atan(System.Math.Abs(dE) / System.Math.Abs(dN)) + System.Math.PI
                Case (dE < 0.0 And dN = 0.0)
                    Azimuth = System.Math.PI * 3 / 2
                Case (dE < 0.0 And dN > 0.0)
                    Azimuth = System.Math.Atan(dN / System.Math.Abs(dE)) + System.Math.PI * 3 / 2
                ' Reached only when dN or dE is NaN, because every comparison with NaN is false.
                Case Else
                    Throw New Exception("Calculate Azimuth encountered an unexpected error.")
            End Select

            Return Azimuth
        End Function

        Public Shared Function PutAnglesBackInCircle(ByVal InputAngle As Double) As Double
            ' One full turn per pass, so -π/2 becomes 3π/2 and 5π becomes π.
            While InputAngle < 0
                InputAngle += 2 * System.Math.PI
            End While
            While InputAngle >= 2 * System.Math.PI
                InputAngle -= 2 * System.Math.PI
            End While
            Return InputAngle
        End Function

    End Class
End Namespace
