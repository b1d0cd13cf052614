' Finds the straight-line distance between two geodetic points. Each point is converted to
' earth-centred coordinates, and their difference is rotated into a north, east, up frame at
' PointA. Three fixed rotation matrices and a correction matrix are multiplied through
' Calcs.Matrices.MultiplyMatrix. Only the slope distance is returned.
Imports System.Math
Namespace Core.Coordinates
    Public Class GeodeticCalculations

        ''' <summary>
        ''' Calculates the slope distance between two geodetic positions, by converting both to ECEF and rotating the vector between them into a local system.
        ''' </summary>
        ''' <param name="PointA"></param>
        ''' <param name="PointB"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateGeodeticSlopeDistance(ByVal PointA As GeoPosition, ByVal PointB As GeoPosition) As Double
            ' This uses the same formula as GeoPosToECEF: 6378137 and 0.006694379 play the roles
            ' of EquatorialRadius and the squared eccentricity term there. AncRadius is the radius
            ' term that is divided by the square-root factor.
            Dim AncRadius As Double = 6378137 / Sqrt(1 - (0.006694379 * (Sin(PointA.Latitude * PI / 180)) ^ 2))
            Dim ax As Double = (AncRadius + PointA.EllipHeight) * Cos(PointA.Latitude * PI / 180) * Cos(PointA.Longitude * PI / 180)
            Dim ay As Double = (AncRadius + PointA.EllipHeight) * Cos(PointA.Latitude * PI / 180) * Sin(PointA.Longitude * PI / 180)
            Dim az As Double = ((1 - 0.006694379) * AncRadius + PointA.EllipHeight) * Sin(PointA.Latitude * PI / 180)

            Dim bNCorners As Double = 6378137 / Sqrt(1 - (0.006694379 * (Sin(PointB.Latitude * PI / 180)) ^ 2))
            Dim bx As Double = (bNCorners + PointB.EllipHeight) * Cos(PointB.Latitude * PI / 180) * Cos(PointB.Longitude * PI / 180)
            Dim by As Double = (bNCorners + PointB.EllipHeight) * Cos(PointB.Latitude * PI / 180) * Sin(PointB.Longitude * PI / 180)
            Dim bz As Double = ((1 - 0.006694379) * bNCorners + PointB.EllipHeight) * Sin(PointB.Latitude * PI / 180)

            '*****************   CALCULATE VECTOR AND SLOPE DISTANCE   *****************

            Dim DeltaCc(2, 0) As Double
            ' This is the vector from A to B in earth-centred metres, held as a 3x1 column so it
            ' can be multiplied by the 3x3 matrices.
            DeltaCc(0, 0) = bx - ax
            DeltaCc(1, 0) = by - ay
            DeltaCc(2, 0) = bz - az

            '*****************   ROTATE VECTOR INTO LOCAL COORDINATE SYSTEM AND CALCULATE AZIMUTH AND ZENITH ANGLE   *****************

            Dim RotationMatrix1(2, 2) As Double
            'Matrix I, Min
            RotationMatrix1(0, 0) = 1 : RotationMatrix1(0, 1) = 0 : RotationMatrix1(0, 2) = 0
            RotationMatrix1(1, 0) = 0 : RotationMatrix1(1, 1) = -1 : RotationMatrix1(1, 2) = 0
            RotationMatrix1(2, 0) = 0 : RotationMatrix1(2, 1) = 0 : RotationMatrix1(2, 2) = 1

            ' Matrix II turns about the second axis by latitude minus 90 degrees. Together with
            ' Matrix III, this tilts the earth axis onto PointA's local vertical.
            Dim RotationMatrix2(2, 2) As Double
            'Matrix II, Maj
            RotationMatrix2(0, 0) = Cos((PointA.Latitude - 90) * PI / 180) : RotationMatrix2(0, 1) = 0 : RotationMatrix2(0, 2) = -1 * Sin((PointA.Latitude - 90) * PI / 180)
            RotationMatrix2(1, 0) = 0 : RotationMatrix2(1, 1) = 1 : RotationMatrix2(1, 2) = 0
            RotationMatrix2(2, 0) = Sin((PointA.Latitude - 90) * PI / 180) : RotationMatrix2(2, 1) = 0 : RotationMatrix2(2, 2) = Cos((PointA.Latitude - 90) * PI / 180)

            ' Matrix III turns about the polar axis by longitude minus 180 degrees, which lines
            ' the first axis up with PointA's meridian.
            Dim RotationMatrix3(2, 2) As Double
            'Matrix III, Nij
            RotationMatrix3(0, 0) = Cos((PointA.Longitude - 180) * PI / 180) : RotationMatrix3(0, 1) = Sin((PointA.Longitude - 180) * PI / 180) : RotationMatrix3(0, 2) = 0
            RotationMatrix3(1, 0) = -1 * Sin((PointA.Longitude - 180) * PI / 180) : RotationMatrix3(1, 1) = Cos((PointA.Longitude - 180) * PI / 180) : RotationMatrix3(1, 2) = 0
            RotationMatrix3(2, 0) = 0 : RotationMatrix3(2, 1) = 0 : RotationMatrix3(2, 2) = 1

            ' The rows come out as north, east and up. Worked example at latitude 0, longitude 0:
            ' Matrix III is diag(-1,-1,1), and the full product maps the difference to north = dZ,
            ' east = dY, up = dX.
            Dim ResultMatrix As Double(,) = Calcs.Matrices.MultiplyMatrix(Calcs.Matrices.MultiplyMatrix(Calcs.Matrices.MultiplyMatrix(RotationMatrix1, RotationMatrix2), RotationMatrix3), DeltaCc)

            Dim aa As Double = 0
            Dim bb As Double = 0
            ' With aa and bb both zero, cc is also zero. LeftSideMatrix is then the identity and
            ' leaves the rotated vector unchanged.
            Dim cc As Double = aa * Tan(PointA.Latitude * PI / 180)

            Dim LeftSideMatrix(2, 2) As Double
            LeftSideMatrix(0, 0) = 1 : LeftSideMatrix(0, 1) = -1 * cc : LeftSideMatrix(0, 2) = -1 * bb
            LeftSideMatrix(1, 0) = cc : LeftSideMatrix(1, 1) = 1 : LeftSideMatrix(1, 2) = -1 * aa
            LeftSideMatrix(2, 0) = bb : LeftSideMatrix(2, 1) = aa : LeftSideMatrix(2, 2) = 1

            Dim MeasurementInGeoSystem As Double(,) = Calcs.Matrices.MultiplyMatrix(LeftSideMatrix, ResultMatrix)

            'Note, the north would be MeasurementInGeoSystem(0,0) and East would be MeasurementInGeoSystem(1,0).

            Dim FlatDistance As Double = Sqrt(MeasurementInGeoSystem(0, 0) ^ 2 + MeasurementInGeoSystem(1, 0) ^ 2)
            ' Every matrix applied is orthogonal, so this length equals the length of the
            ' earth-centred difference vector.
            Dim SlopeDistance As Double = Sqrt(MeasurementInGeoSystem(0, 0) ^ 2 + MeasurementInGeoSystem(1, 0) ^ 2 + MeasurementInGeoSystem(2, 0) ^ 2)

            Dim Azimuth As Double = Atan((MeasurementInGeoSystem(1, 0)) / (MeasurementInGeoSystem(0, 0)))
            Dim VertAngle As Double = Asin((MeasurementInGeoSystem(2, 0)) / (SlopeDistance))

            Return SlopeDistance
        End Function
    End Class
End Namespace
