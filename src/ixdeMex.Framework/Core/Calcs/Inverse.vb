' Computes the distance from one local position to another from differences taken as Pos2 minus
' Pos1 in northing, easting and elevation. The variants ending in 2 also fill an InveseResult with
' an azimuth and, for 3D, a vertical angle. Azimuths are radians clockwise from north, from 0 to
' under 2π, and are chosen from the signs of dN and dE using the same nine cases as
' Angles.CalculateAzimuth.
Namespace Core.Calcs
    Public Class Inverse

#Region "Computation"
        Public Shared Function LocalHzInverse(ByVal Pos1 As Coordinates.LocalPosition, ByVal Pos2 As Coordinates.LocalPosition) As Double
            ' Horizontal only, with elevation ignored: dN = 3 and dE = 4 give 5.
            Dim dN As Double = Pos2.Northing - Pos1.Northing
            Dim dE As Double = Pos2.Easting - Pos1.Easting
            Return System.Math.Sqrt((dN ^ 2) + (dE ^ 2))
        End Function
        Public Shared Function Local3DInverse(ByVal Pos1 As Coordinates.LocalPosition, ByVal Pos2 As Coordinates.LocalPosition) As Double
            ' Or evaluates both checks, and a missing position throws before any coordinate is
            ' read.
            If Pos1 Is Nothing Or Pos2 Is Nothing Then
                Throw New Exception("A local 3D inverse can not be computed unless there are positions set for both Pos1 and Pos2")
            End If
            Dim dN As Double = Pos2.Northing - Pos1.Northing
            Dim dE As Double = Pos2.Easting - Pos1.Easting
            Dim dZ As Double = Pos2.Elevation - Pos1.Elevation
            Return System.Math.Sqrt((dN ^ 2) + (dE ^ 2) + (dZ ^ 2))
        End Function


        Public Shared Function LocalHzInverse2(ByVal Pos1 As Coordinates.LocalPosition, ByVal Pos2 As Coordinates.LocalPosition) As InveseResult
            Dim retVal As New InveseResult()

            Dim dN As Double = Pos2.Northing - Pos1.Northing
            Dim dE As Double = Pos2.Easting - Pos1.Easting
            retVal.Distance = System.Math.Sqrt((dN ^ 2) + (dE ^ 2))


            ' Cases are tested in order, so each sign combination lands in one branch. For
            ' example, dN = -1 and dE = 1 give π/2 + Atan(1) = 3π/4 (135°), and coincident points
            ' give azimuth 0 with distance 0.
            Select Case True
                Case (dN = 0.0 And dE = 0.0)
                    retVal.Azimuth = 0.0
                Case (dN > 0.0 And dE = 0.0)
                    retVal.Azimuth = 0.0
                Case (dN > 0.0 And dE > 0.0)
                    retVal.Azimuth = System.Math.Atan(dE / dN)
                Case (dN = 0 And dE > 0.0)
                    retVal.Azimuth = System.Math.PI / 2
                Case (dN < 0.0 And dE > 0.0)
                    retVal.Azimuth = System.Math.PI / 2 + System.Math.Atan(System.Math.Abs(dN) / dE)
                Case (dN < 0.0 And dE = 0.0)
                    retVal.Azimuth = System.Math.PI
                Case (dN < 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI + System.Math.Atan(System.Math.Abs(dE) / System.Math.Abs(dN))
                Case (dN = 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI * 3 / 2
                Case (dN > 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI * 3 / 2 + System.Math.Atan(dN / System.Math.Abs(dE))
                Case Else
                    ' Reached only when dN or dE is NaN, because every comparison with NaN is
                    ' false.
                    Throw New NotImplementedException("Not possible....")
            End Select

            Return retVal
        End Function

        Public Shared Function Local3DInverse2(ByVal Pos1 As Coordinates.LocalPosition, ByVal Pos2 As Coordinates.LocalPosition) As InveseResult

            Dim retVal As New InveseResult()
            Dim dN As Double = Pos2.Northing - Pos1.Northing
            Dim dE As Double = Pos2.Easting - Pos1.Easting
            Dim dZ As Double = Pos2.Elevation - Pos1.Elevation
            ' Slope distance in three dimensions, while the azimuth below still uses only dN and
            ' dE.
            retVal.Distance = System.Math.Sqrt((dN ^ 2) + (dE ^ 2) + (dZ ^ 2))

            Select Case True
                Case (dN = 0.0 And dE = 0.0)
                    retVal.Azimuth = 0.0
                Case (dN > 0.0 And dE = 0.0)
                    retVal.Azimuth = 0.0
                Case (dN > 0.0 And dE > 0.0)
                    retVal.Azimuth = System.Math.Atan(dE / dN)
                Case (dN = 0.0 And dE > 0.0)
                    retVal.Azimuth = System.Math.PI / 2
                Case (dN < 0.0 And dE > 0.0)
                    retVal.Azimuth = System.Math.PI / 2 + System.Math.Atan(System.Math.Abs(dN) / dE)
                Case (dN < 0.0 And dE = 0.0)
                    retVal.Azimuth = System.Math.PI
                Case (dN < 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI + System.Math.Atan(System.Math.Abs(dE) / System.Math.Abs(dN))
                Case (dN = 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI * 3 / 2
                Case (dN > 0.0 And dE < 0.0)
                    retVal.Azimuth = System.Math.PI * 3 / 2 + System.Math.Atan(dN / System.Math.Abs(dE))
                Case Else
                    Throw New NotImplementedException("Not possible....")
            End Select
            ' Angle measured from straight up: rising by the full distance gives 0, level gives
            ' π/2 and straight down gives π. For example, dN = 3, dE = 0 and dZ = 4 give distance
            ' 5 and Acos(0.8) ≈ 0.6435. Coincident positions make this 0/0, so VerticalAngle is
            ' NaN.
            retVal.VerticalAngle = System.Math.Acos((dZ / retVal.Distance))

            Return retVal
        End Function
#End Region

    End Class

End Namespace
