' Parses an MDA weather sentence into nullable readings. The constructor strips the leading "$"
' and the trailing checksum and line end, then splits the rest on commas. Each reading is set only
' when its unit field holds the expected letter, or for the humidity readings when the value field
' is non-empty; otherwise it stays Nothing.
Imports System.Globalization

Namespace Core.NMEA
Public Class WIMDASentence
    Public Sub New(ByVal CompleteSentence As String)
        ' Removing the first character and the last five leaves array(0) as the sentence
        ' identifier, so each index matches the MDA field position.
        Dim array() As String = CompleteSentence.Substring(1, CompleteSentence.Length - 6).Split(",")
        If (array(4) = "B") Then
            ' Pressure in bars is scaled by 1000, e.g. 1.0132 gives 1013.2.
            Me.Pressure = (Double.Parse(array(3), CultureInfo.InvariantCulture) * 1000)
        End If
        If (array(6) = "C") Then
            Me.AirTemperature = Double.Parse(array(5), CultureInfo.InvariantCulture)
        End If
        If (array(8) = "C") Then
            Me.WaterTemperature = Double.Parse(array(7), CultureInfo.InvariantCulture)
        End If
        If (array(9) <> "") Then
            Me.RelativeHumidity = Double.Parse(array(9), CultureInfo.InvariantCulture)
        End If
        If (array(10) <> "") Then
            Me.AbsoluteHumidity = Double.Parse(array(10), CultureInfo.InvariantCulture)
        End If
        If (array(12) = "C") Then
            Me.DewPoint = Double.Parse(array(11), CultureInfo.InvariantCulture)
        End If
        If (array(14) = "T") Then
            Me.TrueWindDirection = Double.Parse(array(13), CultureInfo.InvariantCulture)
        End If
        If (array(16) = "M") Then
            Me.MagneticWindDirection = Double.Parse(array(15), CultureInfo.InvariantCulture)
        End If
        If (array(20) = "M") Then
            Me.WindSpeed = Double.Parse(array(19), CultureInfo.InvariantCulture)
        End If
    End Sub

    Property Pressure As Double? = Nothing
    Property AirTemperature As Double? = Nothing
    Property WaterTemperature As Double? = Nothing
    Property RelativeHumidity As Double? = Nothing
    Property AbsoluteHumidity As Double? = Nothing
    Property DewPoint As Double? = Nothing
    Property TrueWindDirection As Double? = Nothing
    Property MagneticWindDirection As Double? = Nothing
    Property WindSpeed As Double? = Nothing
End Class
End Namespace
