Imports ixdeMex.Framework.Core.NMEA
Imports Xunit

Public Class NMEATests

    <Fact>
    Public Sub ParseNMEA_ReadsGGA()
        Dim parsed = NMEAParser.ParseNMEA("$GPGGA,123519,4807.038,N,01131.000,E,1,08,0.9,545.4,M,46.9,M,,*47" & vbCrLf)

        Dim gga = Assert.IsType(Of NMEAGGASentence)(parsed)
        ' Latitude 4807.038 is in degrees and minutes: 48 + 7.038 / 60 = 48.1173.
        Assert.Equal(48.1173, gga.Latitude.Value, 6)
        Assert.Equal(11.516667, gga.Longitude.Value, 6)
        ' EllipHeight adds the geoid separation to the altitude: 545.4 + 46.9 = 592.3.
        Assert.Equal(592.3, gga.EllipHeight.Value, 6)
        Assert.Equal(1, gga.Quality)
    End Sub

    <Fact>
    Public Sub ParseNMEA_SouthWestNegatesAndBadChecksumIsRefused()
        ' S and W negate the values: 33 + 51.407 / 60 = 33.856783 becomes -33.856783, and 151 +
        ' 12.918 / 60 = 151.2153 becomes -151.2153.
        Dim gga = DirectCast(NMEAParser.ParseNMEA("$GPGGA,123519,3351.407,S,15112.918,W,2,08,0.9,20.0,M,-10.5,M,,*58" & vbCrLf), NMEAGGASentence)
        Assert.Equal(-33.856783, gga.Latitude.Value, 6)
        Assert.Equal(-151.215300, gga.Longitude.Value, 6)

        ' The same sentence as in ParseNMEA_ReadsGGA, with a different checksum, yields Nothing.
        Assert.Null(NMEAParser.ParseNMEA("$GPGGA,123519,4807.038,N,01131.000,E,1,08,0.9,545.4,M,46.9,M,,*48" & vbCrLf))
    End Sub

    <Fact>
    Public Sub WIMDASentence_ReadsFlaggedFieldsOnly()
        Dim mda As New WIMDASentence("$WIMDA,29.9213,I,1.0132,B,21.5,C,,,45.0,,9.2,C,180.0,T,175.0,M,10.5,N,5.4,M*69" & vbCrLf)

        ' Pressure is read from the bars field: 1.0132 × 1000 = 1013.2.
        Assert.Equal(1013.2, mda.Pressure.Value, 6)
        Assert.Equal(21.5, mda.AirTemperature)
        ' Fields left empty, such as water temperature and absolute humidity, read as Nothing
        ' rather than zero.
        Assert.Null(mda.WaterTemperature)
        Assert.Equal(45.0, mda.RelativeHumidity)
        Assert.Null(mda.AbsoluteHumidity)
        Assert.Equal(9.2, mda.DewPoint)
        Assert.Equal(180.0, mda.TrueWindDirection)
        Assert.Equal(175.0, mda.MagneticWindDirection)
        ' Wind speed comes from the M-flagged field, 5.4, not from the N-flagged 10.5.
        Assert.Equal(5.4, mda.WindSpeed)
    End Sub

End Class
