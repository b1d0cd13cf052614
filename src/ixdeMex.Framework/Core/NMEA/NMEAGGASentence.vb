' Parses a GGA sentence into position, height and fix quality, as the NMEASentenceBase subtype
' that NMEAParser.ParseNMEA creates. Latitude and longitude are negated for any hemisphere letter
' other than N or E.
Namespace Core.NMEA
Public Class NMEAGGASentence
    Inherits NMEASentenceBase

    Property Latitude As Double?
    Property Longitude As Double?
    Property EllipHeight As Double?
    Property Quality As Integer?

#Region "Ctor"
    Public Sub New(ByVal sentence As String)
        MyBase.New()
        Dim cells = sentence.Split(",")

        Latitude = DDMMtoDD(cells(2))
        If cells(3) <> "N" Then
            Latitude *= -1
        End If

        Longitude = DDMMtoDD(cells(4))
        If cells(5) <> "E" Then
            Longitude *= -1
        End If

        Quality = Integer.Parse(cells(6))

        ' Adds the geoid separation (field 11) to the altitude above mean sea level (field 9),
        ' giving height above the ellipsoid.
        EllipHeight = Val(cells(9)) + Val(cells(11))
    End Sub
#End Region

    Protected Function DDMMtoDD(ByVal DDMM As String) As Double
        Dim fullval As Double = Val(DDMM)
        Dim deg As Double = System.Math.Floor(CType(fullval, Double) / 100)
        Dim minu As Double = (fullval - (deg * 100)) / 60
        Return deg + minu
    End Function
End Class
End Namespace
