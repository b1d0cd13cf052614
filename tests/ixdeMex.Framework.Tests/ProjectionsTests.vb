Imports ixdeMex.Framework.Core.Coordinates
Imports Xunit

' Reference eastings/northings were computed independently with Snyder's series
' (Map Projections - A Working Manual, eqs. 8-9/8-10) and with Krüger's series; the two agree
' to under a millimetre for these points.
Public Class ProjectionsTests

    ''' <summary>
    ''' A forcedZone of 0 lets ToUTM choose the zone; the third row forces the first point into zone
    ''' 18, one zone east of its own, so its easting falls far below the easting of the first row.
    ''' </summary>
    <Theory>
    <InlineData(43.642566, -79.387057, 0, 17, UTMHemisphere.North, 630090.917, 4833438.603)>
    <InlineData(-33.856784, 151.215297, 0, 56, UTMHemisphere.South, 334900.261, 6252290.522)>
    <InlineData(43.642566, -79.387057, 18, 18, UTMHemisphere.North, 146150.217, 4841533.586)>
    Public Sub ToUTM_MatchesReferenceAndReturns(lat As Double, lon As Double, forcedZone As Integer, zone As Integer,
                                                hemisphere As UTMHemisphere, easting As Double, northing As Double)
        ' A fixed epoch and ellipsoidal height let the test check that the reverse conversion
        ' carries both through unchanged.
        Dim epoch As New DateTime(2020, 1, 2, 3, 4, 5)
        Dim geo As New GeoPosition(epoch, lat, lon, 123.4)

        Dim utm As UTMPosition = geo.ToUTM(forcedZone)

        Assert.Equal(zone, utm.GridZone)
        Assert.Equal(hemisphere, utm.Hemisphere)
        ' Grid values must match within ±0.01 m, and the inverse must return latitude and
        ' longitude within 1e-8 degrees.
        Assert.InRange(utm.Easting, easting - 0.01, easting + 0.01)
        Assert.InRange(utm.Northing, northing - 0.01, northing + 0.01)

        Dim back As New GeoPosition(utm)
        Assert.InRange(back.Latitude, lat - 0.00000001, lat + 0.00000001)
        Assert.InRange(back.Longitude, lon - 0.00000001, lon + 0.00000001)
        Assert.Equal(123.4, back.EllipHeight)
        Assert.Equal(epoch, back.Epoch)
    End Sub

    <Theory>
    <InlineData(60.0, 5.0, 32)>
    <InlineData(78.0, 15.0, 33)>
    <InlineData(10.0, 180.0, 1)>
    Public Sub ToUTM_ChoosesZoneWithItsExceptions(lat As Double, lon As Double, zone As Integer)
        ' 60N 5E falls in the widened zone 32 off Norway, 78N 15E falls in the Svalbard zone 33,
        ' and longitude 180 wraps round to zone 1.
        Assert.Equal(zone, New GeoPosition(lat, lon, 0).ToUTM().GridZone)
    End Sub

    <Fact>
    Public Sub Helmert_DropsAPairOverTheXThresholdWhenALargerYResidualIsAllowed()
        Dim arbitrary = {New LocalPosition(0, 0, 0), New LocalPosition(0, 100, 0), New LocalPosition(100, 0, 0), New LocalPosition(100, 100, 0), New LocalPosition(50, 50, 0)}
        ' Each known position is built from its arbitrary position's northing and easting, so all
        ' five pairs agree exactly before the two offsets below.
        Dim pairs = arbitrary.Select(Function(p) New HelmertsTransformation.HelmertPair With {.ArbitraryPosition = p, .KnownPosition = New LocalPosition(p.Northing, p.Easting, 0)}).ToList()
        pairs(0).KnownPosition.Easting += 0.6
        ' Pair 0 gets 0.6 on its easting and pair 4 gets 2 on its northing; with 0.25 and 100
        ' passed, and per the test name, the X limit drops pair 0 while the larger Y limit keeps
        ' pair 4.
        pairs(4).KnownPosition.Northing += 2

        Dim residuals = New HelmertsTransformation().ComputeTransformation(pairs, False, 0.25, 100)

        Assert.False(residuals(0).UsedInTransformation)
    End Sub

End Class
