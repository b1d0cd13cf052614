Imports System.Math

Namespace Core.Coordinates
    ''' <summary>
    ''' Universal Transverse Mercator on the WGS84 ellipsoid: six-degree zones, scale 0.9996 on the
    ''' central meridian, false easting 500000 m, false northing 10000000 m south of the equator.
    ''' Uses Krüger's series in the third flattening n to order n^6 (sub-millimetre within a zone).
    ''' </summary>
    Public Class Projections

        ''' <summary>
        ''' WGS84 semi-major axis in metres. Every easting and northing scales through it by way of
        ''' RectifyingRadius.
        ''' </summary>
        Private Const SemiMajorAxis As Double = 6378137.0#
        Private Const Flattening As Double = 1.0# / 298.257223563#
        Private Const CentralScale As Double = 0.9996#
        Private Const FalseEasting As Double = 500000.0#
        Private Const FalseNorthingSouth As Double = 10000000.0#

        ''' <summary>
        ''' Third flattening n = f/(2−f), about 0.00168 for WGS84. Each higher power in the series
        ''' below is roughly 600 times smaller than the one before.
        ''' </summary>
        Private Shared ReadOnly N As Double = Flattening / (2.0# - Flattening)
        ''' <summary>
        ''' First eccentricity e = √(f(2−f)), about 0.0818. It is used in the conformal-latitude
        ''' formula in both directions.
        ''' </summary>
        Private Shared ReadOnly Eccentricity As Double = Sqrt(Flattening * (2.0# - Flattening))
        ' Radius of the rectifying sphere
        Private Shared ReadOnly RectifyingRadius As Double = SemiMajorAxis / (1.0# + N) * (1.0# + Pow(N, 2) / 4.0# + Pow(N, 4) / 64.0# + Pow(N, 6) / 256.0#)
        ''' <summary>
        ''' Forward coefficients: Alpha(j−1) weights the terms sin(2jξ′)cosh(2jη′) and
        ''' cos(2jξ′)sinh(2jη′) in ProjectUTM. Alpha(0) is about n/2 ≈ 0.00084, and later entries
        ''' fall off quickly.
        ''' </summary>
        Private Shared ReadOnly Alpha As Double() = {
            N / 2.0# - 2.0# * Pow(N, 2) / 3.0# + 5.0# * Pow(N, 3) / 16.0# + 41.0# * Pow(N, 4) / 180.0# - 127.0# * Pow(N, 5) / 288.0# + 7891.0# * Pow(N, 6) / 37800.0#,
            13.0# * Pow(N, 2) / 48.0# - 3.0# * Pow(N, 3) / 5.0# + 557.0# * Pow(N, 4) / 1440.0# + 281.0# * Pow(N, 5) / 630.0# - 1983433.0# * Pow(N, 6) / 1935360.0#,
            61.0# * Pow(N, 3) / 240.0# - 103.0# * Pow(N, 4) / 140.0# + 15061.0# * Pow(N, 5) / 26880.0# + 167603.0# * Pow(N, 6) / 181440.0#,
            49561.0# * Pow(N, 4) / 161280.0# - 179.0# * Pow(N, 5) / 168.0# + 6601661.0# * Pow(N, 6) / 7257600.0#,
            34729.0# * Pow(N, 5) / 80640.0# - 3418889.0# * Pow(N, 6) / 1995840.0#,
            212378941.0# * Pow(N, 6) / 319334400.0#}
        ''' <summary>
        ''' Reverse coefficients, subtracted in UnProjectUTM. They must stay the inverse of Alpha to
        ''' the same order, or a projected point will not round-trip to its original latitude and
        ''' longitude.
        ''' </summary>
        Private Shared ReadOnly Beta As Double() = {
            N / 2.0# - 2.0# * Pow(N, 2) / 3.0# + 37.0# * Pow(N, 3) / 96.0# - Pow(N, 4) / 360.0# - 81.0# * Pow(N, 5) / 512.0# + 96199.0# * Pow(N, 6) / 604800.0#,
            Pow(N, 2) / 48.0# + Pow(N, 3) / 15.0# - 437.0# * Pow(N, 4) / 1440.0# + 46.0# * Pow(N, 5) / 105.0# - 1118711.0# * Pow(N, 6) / 3870720.0#,
            17.0# * Pow(N, 3) / 480.0# - 37.0# * Pow(N, 4) / 840.0# - 209.0# * Pow(N, 5) / 4480.0# + 5569.0# * Pow(N, 6) / 90720.0#,
            4397.0# * Pow(N, 4) / 161280.0# - 11.0# * Pow(N, 5) / 504.0# - 830251.0# * Pow(N, 6) / 7257600.0#,
            4583.0# * Pow(N, 5) / 161280.0# - 108847.0# * Pow(N, 6) / 3991680.0#,
            20648693.0# * Pow(N, 6) / 638668800.0#}

        ''' <summary>
        ''' Projects a geodetic position to UTM. A ForcedUTMZone of 0 picks the zone from the
        ''' longitude (with the Norway and Svalbard exceptions); 1 to 60 projects into that zone.
        ''' The ellipsoidal height becomes the elevation and the epoch is carried over.
        ''' </summary>
        Public Shared Function ProjectUTM(ByVal PositionToConvert As GeoPosition, ByVal ForcedUTMZone As Integer) As UTMPosition
            ' Zone 0 asks ZoneOf to choose a zone. The range check comes after that choice, so a
            ' chosen zone is checked too, and any forced value outside 1 to 60 throws.
            Dim Zone As Integer = ForcedUTMZone
            If Zone = 0 Then Zone = ZoneOf(PositionToConvert.Latitude, PositionToConvert.Longitude)
            If Zone < 1 OrElse Zone > 60 Then Throw New ArgumentOutOfRangeException("ForcedUTMZone", ForcedUTMZone, "A UTM zone is 1 to 60, or 0 to choose it from the longitude.")

            Dim Phi As Double = PositionToConvert.Latitude * PI / 180.0#
            ' The offset from the central meridian is wrapped into (−π, π]. For example, forcing
            ' zone 1 (central meridian −177°) for longitude 179° gives 356°, which wraps to −4°,
            ' so the point lands just west of zone 1 instead of far off the grid.
            Dim Lambda As Double = NormalizeRadians((PositionToConvert.Longitude - CentralMeridian(Zone)) * PI / 180.0#)

            ' Conformal latitude, as its tangent
            Dim Tau As Double = Tan(Phi)
            Dim Sigma As Double = Sinh(Eccentricity * Atanh(Eccentricity * Tau / Sqrt(1.0# + Tau * Tau)))
            ' τ′ is the tangent of the conformal latitude, built from τ and σ. Working with
            ' tangents avoids taking angles back and forth.
            Dim TauPrime As Double = Tau * Sqrt(1.0# + Sigma * Sigma) - Sigma * Sqrt(1.0# + Tau * Tau)

            ' Gauss-Schreiber (spherical transverse Mercator) coordinates
            Dim XiPrime As Double = Atan2(TauPrime, Cos(Lambda))
            ' On the central meridian λ = 0, so η′ = 0, which is later what puts the easting at
            ' exactly 500000.
            Dim EtaPrime As Double = Asinh(Sin(Lambda) / Sqrt(TauPrime * TauPrime + Cos(Lambda) * Cos(Lambda)))

            ' The series starts from the spherical values and adds six ellipsoidal corrections.
            ' Loop index j selects Alpha(j−1) and the harmonic 2j.
            Dim Xi As Double = XiPrime
            Dim Eta As Double = EtaPrime
            For j As Integer = 1 To 6
                Xi += Alpha(j - 1) * Sin(2 * j * XiPrime) * Cosh(2 * j * EtaPrime)
                Eta += Alpha(j - 1) * Cos(2 * j * XiPrime) * Sinh(2 * j * EtaPrime)
            Next

            Dim Result As New UTMPosition
            Result.Epoch = PositionToConvert.Epoch
            Result.GridZone = Zone
            ' Hemisphere comes only from the sign of latitude, so a point on the equator is North,
            ' with northing 0.
            Result.Hemisphere = If(PositionToConvert.Latitude < 0, UTMHemisphere.South, UTMHemisphere.North)
            ' ξ and η are distances on the rectifying sphere divided by its radius. Multiplying by
            ' 0.9996 × RectifyingRadius (about 6364902 m) turns them into grid metres.
            Result.Easting = FalseEasting + CentralScale * RectifyingRadius * Eta
            ' The southern false northing keeps northings positive. For example, latitude −1° on
            ' the central meridian gives ξ·k0·A ≈ −110530 m, so the northing is about 9889470.
            Result.Northing = CentralScale * RectifyingRadius * Xi + If(Result.Hemisphere = UTMHemisphere.South, FalseNorthingSouth, 0.0#)
            ' The height is copied unchanged; the projection does not alter it.
            Result.Elevation = PositionToConvert.EllipHeight
            Result.ElevationType = ElevationType.Ellipsoidal
            Return Result
        End Function

        ''' <summary>
        ''' Converts a UTM position (GridZone 1 to 60, Hemisphere) back to latitude and longitude.
        ''' The elevation becomes the ellipsoidal height and the epoch is carried over.
        ''' </summary>
        Public Shared Function UnProjectUTM(ByVal PositionToConvert As UTMPosition) As GeoPosition
            Dim Zone As Integer = PositionToConvert.GridZone
            If Zone < 1 OrElse Zone > 60 Then Throw New ArgumentOutOfRangeException("PositionToConvert", Zone, "The UTM position has no zone from 1 to 60.")

            ' Hemisphere alone chooses the false northing. A southern northing below 10000000
            ' gives a negative ξ and hence a southern latitude.
            Dim FalseNorthing As Double = If(PositionToConvert.Hemisphere = UTMHemisphere.South, FalseNorthingSouth, 0.0#)
            Dim Xi As Double = (PositionToConvert.Northing - FalseNorthing) / (CentralScale * RectifyingRadius)
            Dim Eta As Double = (PositionToConvert.Easting - FalseEasting) / (CentralScale * RectifyingRadius)

            ' The reverse series is evaluated at the grid values ξ and η, not at the primed
            ' values, and Beta terms are subtracted. This mirrors the forward loop exactly.
            Dim XiPrime As Double = Xi
            Dim EtaPrime As Double = Eta
            For j As Integer = 1 To 6
                XiPrime -= Beta(j - 1) * Sin(2 * j * Xi) * Cosh(2 * j * Eta)
                EtaPrime -= Beta(j - 1) * Cos(2 * j * Xi) * Sinh(2 * j * Eta)
            Next

            Dim SinhEtaPrime As Double = Sinh(EtaPrime)
            Dim SinXiPrime As Double = Sin(XiPrime)
            Dim CosXiPrime As Double = Cos(XiPrime)

            ' Tangent of the conformal latitude, then Newton's method for the geodetic latitude
            Dim TauPrime As Double = SinXiPrime / Sqrt(SinhEtaPrime * SinhEtaPrime + CosXiPrime * CosXiPrime)
            ' Newton's method starts from τ′ because geodetic and conformal latitude differ only
            ' slightly, so a few steps usually suffice.
            Dim Tau As Double = TauPrime
            ' The loop runs at most 10 times and stops once the change in the tangent is below
            ' 1e−12. If that is never reached, the last τ is used without error.
            For Iteration As Integer = 1 To 10
                ' σ and τ′ are recomputed with the same formula as in ProjectUTM. Both places must
                ' stay identical for the inversion to be exact.
                Dim Sigma As Double = Sinh(Eccentricity * Atanh(Eccentricity * Tau / Sqrt(1.0# + Tau * Tau)))
                Dim TauI As Double = Tau * Sqrt(1.0# + Sigma * Sigma) - Sigma * Sqrt(1.0# + Tau * Tau)
                ' Newton step: the error in τ′ divided by the derivative dτ′/dτ, written in closed
                ' form with 1−e².
                Dim DeltaTau As Double = (TauPrime - TauI) / Sqrt(1.0# + TauI * TauI) *
                    (1.0# + (1.0# - Eccentricity * Eccentricity) * Tau * Tau) / ((1.0# - Eccentricity * Eccentricity) * Sqrt(1.0# + Tau * Tau))
                Tau += DeltaTau
                If Abs(DeltaTau) < 0.000000000001# Then Exit For
            Next

            Dim Result As New GeoPosition
            Result.Epoch = PositionToConvert.Epoch
            Result.Latitude = Atan(Tau) * 180.0# / PI
            ' The sum is not wrapped. For example, zone 1 with an offset of −4° returns −181
            ' rather than 179.
            Result.Longitude = CentralMeridian(Zone) + Atan2(SinhEtaPrime, CosXiPrime) * 180.0# / PI
            Result.EllipHeight = PositionToConvert.Elevation
            Return Result
        End Function

        Private Shared Function CentralMeridian(ByVal Zone As Integer) As Double
            ' Zone 1 gives −177°, zone 31 gives 3°, and zone 60 gives 177°: each zone's 6° band is
            ' centred on this meridian.
            Return Zone * 6.0# - 183.0#
        End Function

        Private Shared Function ZoneOf(ByVal Latitude As Double, ByVal Longitude As Double) As Integer
            ' Wraps any longitude into [−180, 180). For example, 190 becomes 190 −
            ' 360·Floor(370/360) = −170.
            Dim Lon As Double = Longitude - 360.0# * Floor((Longitude + 180.0#) / 360.0#)
            ' Lon −170 gives Floor(10/6) + 1 = zone 2, which covers −174° to −168°.
            Dim Zone As Integer = CInt(Floor((Lon + 180.0#) / 6.0#)) + 1
            ' Guards against zone 61 if rounding makes Lon + 180 reach 360.
            If Zone > 60 Then Zone = 1
            ' Band V: south-western Norway belongs to zone 32
            If Latitude >= 56.0# AndAlso Latitude < 64.0# AndAlso Lon >= 3.0# AndAlso Lon < 12.0# Then Zone = 32
            ' Band X: Svalbard uses zones 31, 33, 35 and 37 only
            If Latitude >= 72.0# AndAlso Latitude < 84.0# AndAlso Lon >= 0.0# AndAlso Lon < 42.0# Then
                ' The Svalbard bands split at 9°, 21° and 33°. For example, Lon 15° falls in zone
                ' 33.
                If Lon < 9.0# Then
                    Zone = 31
                ElseIf Lon < 21.0# Then
                    Zone = 33
                ElseIf Lon < 33.0# Then
                    Zone = 35
                Else
                    Zone = 37
                End If
            End If
            Return Zone
        End Function

        Private Shared Function NormalizeRadians(ByVal Angle As Double) As Double
            ' Maps any angle into (−π, π] through its sine and cosine, whatever the number of
            ' turns.
            Return Atan2(Sin(Angle), Cos(Angle))
        End Function

        Private Shared Function Asinh(ByVal X As Double) As Double
            Return Log(X + Sqrt(X * X + 1.0#))
        End Function

        Private Shared Function Atanh(ByVal X As Double) As Double
            ' Defined for |X| < 1. The callers pass e·τ/√(1+τ²), whose magnitude stays below e ≈
            ' 0.082.
            Return 0.5# * Log((1.0# + X) / (1.0# - X))
        End Function
    End Class
End Namespace
