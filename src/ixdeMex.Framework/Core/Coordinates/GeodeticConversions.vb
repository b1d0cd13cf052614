Imports System.Math
Imports ixdeMex.Framework.Core.Coordinates
Namespace Core.Coordinates
    ''' <summary>
    ''' Class contains the different conversionAlgorithm functions to convert from a Geodetic to ECEF system
    ''' </summary>
    Public Class GeodeticConversions

        ''' <summary>
        ''' Convert from Geodetic LLH coordinate to ECEF coordinate.
        ''' </summary>
        ''' <param name="InputGeoPos"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GeoPosToECEF(ByVal InputGeoPos As GeoPosition) As ECEFPosition
            'Decimal degrees to radians
            Dim LatitudeRadians As Double = InputGeoPos.Latitude * PI / 180
            Dim LongitudeRadians As Double = InputGeoPos.Longitude * PI / 180

            'GRS-80 Constants
            Dim FlatteningBottom As Double = 298.257222101  ' Flattening Bottom
            ' This holds the flattening itself, f = 1 / 298.257222101, which is about 0.0033528.
            Dim InverseFlattening As Double = 1.0# / FlatteningBottom ' Flattening Formula
            ' e² = 2f − f², which is about 0.00669438.
            Dim Eccentricity As Double = 2.0# * InverseFlattening - InverseFlattening * InverseFlattening ' Eccentricity Squared
            Dim EquatorialRadius As Double = 6378137.0# 'Major Axis

            ' Dividing the equatorial radius by this gives the prime vertical radius N. N is
            ' exactly 6378137 m at the equator.
            Dim ConvergenceMultiplier As Double = Sqrt(1.0# - Eccentricity * Pow(Sin(LatitudeRadians), 2.0#)) 'N

            Dim X As Double = (EquatorialRadius / ConvergenceMultiplier + InputGeoPos.EllipHeight) * Cos(LatitudeRadians) * Cos(LongitudeRadians)
            Dim Y As Double = (EquatorialRadius / ConvergenceMultiplier + InputGeoPos.EllipHeight) * Cos(LatitudeRadians) * Sin(LongitudeRadians)
            ' Z scales N by (1 − e²). For example, latitude 0, longitude 0 and height 0 give
            ' (6378137, 0, 0).
            Dim Z As Double = (EquatorialRadius * (1.0# - Eccentricity) / ConvergenceMultiplier + InputGeoPos.EllipHeight) * Sin(LatitudeRadians)

            Return New ECEFPosition With {.X = X, .Y = Y, .Z = Z}
        End Function

    End Class


End Namespace
