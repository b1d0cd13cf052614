' Parses a comma-separated GGA position sentence into nullable properties and can turn the result
' into a GeoPosition. The constructor reads the fix quality first and fills latitude, longitude,
' satellite count and altitude only when it is 1 or higher. Otherwise those fields stay Nothing,
' and ToGeoPos then throws because it needs latitude, longitude and altitude.
Namespace Core.NMEA
Public Class GPGGASentence
    Public Sub New(ByVal CompleteSentence As String)
        Dim array() As String = CompleteSentence.Split(",")

        Me.FixQuality = array(6)

        ' A fix quality of 0 means no fix, so the position fields are left unset.
        If (Me.FixQuality >= 1) Then
            Dim Lat As Double = Me.DDMMtoDD(array(2))
            ' Only "S" negates the latitude; any other letter leaves it positive.
            If array(3) <> "N" Then
                If array(3) = "S" Then
                    Lat *= -1
                End If
            End If

            Me.Latitude = Lat


            Dim Lon As Double = Me.DDMMtoDD(array(4))
            If array(5) <> "E" Then
                If array(5) = "W" Then
                    Lon *= -1
                End If
            End If
            Me.Longitude = Lon

            Me.NumberOfSats = array(7)

            ' Val reads the leading number of the field and gives 0 for an empty one.
            Me.Altitude = Val(array(9))
        End If
    End Sub

    Property Time As String

    Property Latitude As Double? = Nothing
    Property Longitude As Double? = Nothing
    Property FixQuality As Integer? = Nothing
    Property NumberOfSats As Integer? = Nothing
    Property HDOP As Double? = Nothing
    Property Altitude As Double? = Nothing
    Property GeoidSeparation As Double? = Nothing
    Property DGPSAge As Integer? = Nothing
    Property DGPSRefID As String

    Public Function ToGeoPos() As Coordinates.GeoPosition
        If Me.Latitude.HasValue And Me.Longitude.HasValue And Me.Altitude.HasValue Then
            Dim _pos As New Coordinates.GeoPosition(CType(Me.Latitude, Double), CType(Me.Longitude, Double), CType(Me.Altitude, Double), False)
            ' The epoch is the current UTC time at conversion, not the time field of the sentence.
            _pos.Epoch = Now.ToUniversalTime
            Return _pos
        Else
            Throw New Exception("Can't convert to a GeoPosition, GPGGA has no coordinates.")
        End If
    End Function

    Private Function DDtoDDMM(ByVal DD As Double) As String
        Dim I As Integer

        I = CType(Math.Floor(DD), Integer)

        Dim M As Double

        M = (DD - I) * 60

        Return Format(I, "00") & Format(M, "00.0000000000")

    End Function

    ''' <summary>
    ''' Splits ddmm.mmm into degrees and minutes, e.g. "4807.038" gives 48 + 7.038/60 = 48.1173.
    ''' </summary>
    Private Function DDMMtoDD(ByVal DDMM As String) As Double
        Dim fullval As Double = Val(DDMM)
        Dim deg As Double = System.Math.Floor(CType(fullval, Double) / 100)
        Dim minu As Double = (fullval - (deg * 100)) / 60
        Return deg + minu
    End Function

End Class
End Namespace
