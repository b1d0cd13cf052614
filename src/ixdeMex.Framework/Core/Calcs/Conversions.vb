' Converts angles between radians, decimal degrees, a packed DMS number and two text forms, 14º
' 45' 20" and 14-45-20. In the packed number, 14.4520 means 14°45'20": two digits of minutes, two
' of seconds, then fractional seconds. Conversions chain through one another: radians become
' degrees, DDtoDMS packs degrees, and the Sexi methods unpack a packed value by formatting it in
' invariant culture and slicing fixed digit positions after the dot. Methods that split an angle
' work on its magnitude and restore the sign at the end, except DDtoFormattedDMS, which shows the
' sign only as a hemisphere letter. Option Compare Text only affects = comparisons of strings.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Globalization
Imports System.Text
Namespace Core.Calcs
    Public Class Conversions


        ''' <summary>
        ''' Converts RAD to DD
        ''' </summary>
        Public Shared Function RADtoDD(ByVal inputRAD As Double) As Double
            Return inputRAD * 180 / Math.PI
        End Function

        ''' <summary>
        ''' Converts Decimal Degrees to Radians
        ''' </summary>
        Public Shared Function DDtoRAD(ByVal inputDD As Double) As Double
            Return inputDD / 180 * Math.PI
        End Function

        Public Shared Function RADtoDMS(ByVal Radians As Double, Optional ByVal decimalSeconds As Integer = 0) As Double
            ' Goes through decimal degrees, so the result is packed DMS, e.g. π/4 gives 45 degrees
            ' and packs to 45.
            Return DDtoDMS(RADtoDD(Radians))
        End Function

        Public Shared Function DMStoRAD(ByVal dms As Double) As Double
            Return DDtoRAD(DMStoDD(dms))
        End Function

        ''' <summary>
        ''' This function takes a value in the format of DMS, and converts it into Decimal Degrees.
        ''' </summary>
        Public Shared Function DMStoDD(ByVal dms As Double) As Double
            ' Twelve fixed decimals in invariant culture guarantee a '.' separator and enough
            ' digits for the fixed-position slices below; 14.452 gives "14.452000000000".
            ' A negative value is read from its magnitude and the sign applied to the result.
            Dim inputStr As String = String.Format(CultureInfo.InvariantCulture, "{0:0.000000000000}", Math.Abs(dms))
            ' InStr is 1-based, so dot equals the 0-based index of the first digit after the
            ' point. Substring(0, dot - 1) takes the degree digits, Substring(dot, 2) the minutes
            ' and Substring(dot + 2) everything after them.
            Dim dot As Integer = InStr(inputStr, ".")
            'Extract Degrees
            Dim StrDegrees As Double = Val(inputStr.Substring(0, dot - 1))
            'Extract minutes
            Dim StrMinutes As Double = Val(inputStr.Substring(dot, 2))
            'Extract Seconds
            Dim StrSeconds As String = inputStr.Substring(dot + 2)
            ' The first two remaining digits are whole seconds and the rest their fraction, so
            ' "2000000000" becomes "20.00000000". The twelve-decimal format always leaves enough
            ' digits for this.
            StrSeconds = StrSeconds.Substring(0, 2) & "." & StrSeconds.Substring(2)
            Dim Seconds As Double = Val(StrSeconds)

            ' For 14.452 this gives 14 + 45/60 + 20/3600 = 14.755556. A seconds field of 60 or
            ' more still adds correctly because the parts are summed: 14.4560 gives the same as
            ' 14.4600.
            Dim AsFloat As Double = StrDegrees + (StrMinutes / 60) + (Seconds / 3600)
            Return Math.Sign(dms) * AsFloat

        End Function


        ''' <summary>
        ''' Converts Decimal Degrees to DMS
        ''' </summary>
        Public Shared Function DDtoDMS(ByVal DD As Double) As Double

            Dim Negative As Integer = 1
            If DD < 0 Then
                Negative = -1
                DD = Math.Abs(DD)
            End If
            ' For 14.755556, Degree is 14, Minute is floor(45.33336) = 45 and Second is about
            ' 20.0016, which packs to 14 + 0.45 + 0.00200016 = 14.45200016.
            Dim Degree As Double = Math.Floor(DD)
            Dim Frac As Double = DD - Degree
            Dim Minute As Double = Math.Floor(Frac * 60)
            Dim Second As Double = (Frac - Minute / 60) * 3600

            ' Rounding to eight places turns float noise such as 59.999999997 into 60, so the
            ' carry below catches it instead of packing a seconds field just under 60.
            Second = Math.Round(Second, 8)

            ' Carries ripple: 60 seconds add a minute, 60 minutes add a degree, and a total of 360
            ' degrees or more loses one full turn.
            If Second >= 60 Then
                Second = Second - 60
                Minute += 1
            End If
            If Minute >= 60 Then
                Minute = Minute - 60
                Degree += 1
            End If
            If Degree >= 360 Then
                Degree -= 360
            End If

            ' Only need 12 decimal places, since that takes us down to nanodegrees
            Return Negative * (Degree + (Minute / 100) + (Second / 10000))
        End Function

        Public Shared Function SStoHMS(ByVal Seconds As Long) As String
            ' Splits a count of seconds into parts. For example, 3725 gives 1 hour, 2 minutes and
            ' 5 seconds and returns "01:02:05". Hours are padded to at least two digits and grow
            ' as needed, so 360000 gives "100:00:00".
            Dim Hours As Long = CLng(Math.Floor(Seconds / 3600))
            Dim Minutes As Long = CLng(Math.Floor((Seconds - (Hours * 3600)) / 60))
            Dim remainingSeconds As Long = Convert.ToInt64(Math.Floor(Convert.ToDecimal(Seconds - (Hours * 3600) - (Minutes * 60))))

            While remainingSeconds >= 60
                remainingSeconds = remainingSeconds - 60
                Minutes = Minutes + 1
            End While
            While Minutes >= 60
                Minutes = Minutes - 60
                Hours = Hours + 1
            End While

            Return Format(Hours, "#####00") & ":" & Format(Minutes, "00") & ":" & Format(remainingSeconds, "00")
        End Function

        Public Shared Function RADtoFormattedDMS(ByVal Rad As Double) As String
            ' Radians become packed DMS and then text such as 14º 45' 20". The four-decimal
            ' formatting in SexiToFormatedDMS rounds the seconds to whole seconds.
            Return Conversions.SexiToFormatedDMS(RADtoDMS(Rad))
        End Function

        Public Shared Function RADtoFormattedDMS2(ByVal Rad As Double) As String
            ' Same path, but the result is the hyphen form, such as 14-45-20.
            Return Conversions.SexiToFormatedDMS2(RADtoDMS(Rad))
        End Function

        Public Shared Function RADtoDMSpS(ByVal Radians As Double, Optional ByVal NumberOfPlacesAfterSecondsDecimal As Integer = 6) As String
            ' Converts to degrees inline and passes on the requested number of fractional-second
            ' digits.
            Return Conversions.DDtoDMSpS(Radians * (180 / Math.PI), NumberOfPlacesAfterSecondsDecimal)
        End Function

        ''' <summary>
        ''' Converts Decimal Degrees to DMS++ (100.000000) denoting degrees-minutes-seconds-partialseconds (nanodegrees)
        ''' </summary>
        Public Shared Function DDtoDMSpS(ByVal DD As Double, Optional ByVal NumberOfPlacesAfterSecondsDecimal As Integer = 6) As String

            Dim Negative As Integer = 1
            If DD < 0 Then
                Negative = -1
                DD = Math.Abs(DD)
            End If
            ' Same split as DDtoDMS but without the eight-place rounding. Seconds that round to 60
            ' at six places are set to 0 and a minute is carried, 60 minutes become a degree, and
            ' degrees are not wrapped at 360.
            Dim Degree As Double = Math.Floor(DD)
            Dim Frac As Double = DD - Degree
            Dim Minute As Double = Math.Floor(Frac * 60)
            Dim Second As Double = (Frac - Minute / 60) * 3600

            If Math.Round(Second, 6) >= 60 Then
                Second = 0
                Minute += 1
            End If
            If Minute >= 60 Then
                Minute = 0
                Degree += 1
            End If

            Dim roundedDD As Double = Negative * (Degree + (Minute / 100) + (Second / 10000))

            Dim Neg2 As Integer = 1
            If roundedDD < 0 Then
                Neg2 = -1
                roundedDD = Math.Abs(roundedDD)
            End If
            ' Four decimals cover minutes and whole seconds, and each added zero gives one
            ' fractional-second digit. The default of 6 yields "0.0000000000", and ToString rounds
            ' at the last digit.
            Dim zerostring As String = "0.0000"

            If NumberOfPlacesAfterSecondsDecimal > 0 Then
                For i As Integer = 1 To NumberOfPlacesAfterSecondsDecimal
                    zerostring = zerostring & "0"
                Next
            End If

            Dim str As String = roundedDD.ToString(zerostring, CultureInfo.InvariantCulture)
            ' Mid is 1-based. With 14.45200016 and 6 places, str is "14.4520001600" and dot is 3.
            ' Mid(str, 4, 2) is "45", Mid(str, 6, 2) is "20" and Mid(str, 8) is "001600", giving
            ' "14-45-20.001600".
            Dim dot As Integer = InStr(str, ".")
            'Seconds whole number.
            Dim ssecs As String = Math.Floor(roundedDD).ToString & "-" & Mid(str, (dot + 1), 2) & "-" & Mid(str, (dot + 3), 2)
            If NumberOfPlacesAfterSecondsDecimal >= 1 Then
                ssecs = ssecs & "." & Mid(str, dot + 5)
            End If

            If Neg2 = -1 Then
                ssecs = "-" & ssecs
            End If

            Return ssecs
        End Function

        ''' <summary>
        ''' Converts Decimal Degrees to Formatted DMS
        ''' </summary>
        ''' <param name="XorY">Accepts X or Y</param>
        ''' <param name="SecondsFormatter">Used to format the seconds.  Example: "00.0" pads 0 to the front of the seconds (when dealing with numbers less that or equal to 9, and shows 1 decimal place.</param>
        ''' <returns>7º 52' 20.8"</returns>
        Public Shared Function DDtoFormattedDMS(ByVal DD As Double,
                                                Optional ByVal XorY As String = "",
                                                Optional ByVal SecondsFormatter As String = "00.0") As String

            ' Works on the magnitude; the sign only chooses the hemisphere letter below and is
            ' otherwise dropped.
            Dim ddSave As Double = Math.Abs(DD)

            Dim Degree As Double = Math.Floor(ddSave)
            Dim Frac As Double = ddSave - Degree
            Dim Minute As Double = Math.Floor(Frac * 60)
            Dim Second As Double = (Frac - Minute / 60) * 3600

            ' For 7.872444 this gives 7º 52' 20.8". Minutes are zero-padded, and seconds follow
            ' SecondsFormatter, whose decimal separator comes from the current culture through
            ' Format.
            Dim Formatted As String = Degree.ToString & "º " & Format(Minute, "00") & "' " & Format(Second, SecondsFormatter) & Chr(34).ToString

            ' String.Equals compares ordinally and is not affected by Option Compare Text. Only an
            ' uppercase "X" or "Y" adds E/W or N/S; any other value returns the bare text.
            If String.Equals(XorY, "X") Then
                If DD < 0 Then
                    DDtoFormattedDMS = Formatted & " W"
                Else
                    DDtoFormattedDMS = Formatted & " E"
                End If
            ElseIf String.Equals(XorY, "Y") Then
                If DD < 0 Then
                    DDtoFormattedDMS = Formatted & " S"
                Else
                    DDtoFormattedDMS = Formatted & " N"
                End If
            Else
                DDtoFormattedDMS = Formatted
            End If

        End Function

        Public Shared Function DDtoFormattedDMS2(ByVal DD As Double) As String
            ' Degrees go to radians and then to packed DMS, so the result is the hyphen form with
            ' whole seconds.
            Return Conversions.SexiToFormatedDMS2(Conversions.RADtoDMS(DD * Math.PI / 180))
        End Function


        ''' <summary>
        ''' Converts formatted dms (14º 45' 20") to radians.
        ''' </summary>
        Public Shared Function FormattedDMStoRAD(ByVal FormattedDMS As String) As Double

            Dim ChrDeg As String = "º"
            Dim ChrMin As String = "'"
            Dim ChrSec As String = Chr(34).ToString
            ' Strips the degree, minute and second marks and turns each space into a hyphen, so
            ' 14º 45' 20" becomes 14-45-20 and a leading minus passes through. Exactly one space
            ' is expected between parts; extra spaces leave empty parts that fail the Integer
            ' conversion.
            Dim DMSbuilder As New StringBuilder(FormattedDMS)
            DMSbuilder.Replace(ChrDeg, "")
            DMSbuilder.Replace(ChrMin, "")
            DMSbuilder.Replace(ChrSec, "")
            DMSbuilder.Replace(" ", "-")
            FormattedDMS = DMSbuilder.ToString
            Return FormattedDMS2toRAD(FormattedDMS)

        End Function


        ''' <summary>
        ''' Converts a formatted DMS (14-45-20) to Decimal Degrees
        ''' </summary>
        Public Shared Function FormattedDMS2toDD(ByVal FormattedDMS As String) As Double
            ' Round-trips through radians, so the result carries the small floating error of two π
            ' conversions.
            Dim DD As Double = FormattedDMS2toRAD(FormattedDMS) * 180 / Math.PI
            Return DD
        End Function

        ''' <summary>
        ''' Converts formatted dms (14-45-20) to radians.
        ''' </summary>
        Public Shared Function FormattedDMS2toRAD(ByVal FormattedDMS As String) As Double
            ' Under Option Compare Text, Nothing also compares equal to "", so both return 0.
            If FormattedDMS = "" Then
                Return 0
            End If

            ' A leading '-' is the sign, taken off before the split and applied to the whole value.
            Dim Sign As Integer = If(FormattedDMS.StartsWith("-"), -1, 1)
            If Sign < 0 Then FormattedDMS = FormattedDMS.Substring(1)
            ' Chr(45) is the hyphen. Fewer than three parts, or a part with no digits, throws. The
            ' parts rebuild a packed value: 14-45-20 gives 14 + 0.45 + 0.002 = 14.452, which
            ' DMStoRAD then converts with the sign applied to the whole value.
            Dim DMSsplit() As String = FormattedDMS.Split(Chr(45))
            Dim RAD As Double = Conversions.DMStoRAD(Sign * (CType(DMSsplit(0), Integer) + (CType(DMSsplit(1), Integer) / 100) + (CType(DMSsplit(2), Integer) / 10000)))
            Return RAD
        End Function


        ''' <summary>
        ''' Converts SEXI to Decimal Degrees
        ''' </summary>
        Public Shared Function SexiToDD(ByVal sexi As Double) As Double
            Dim Neg As Boolean
            If sexi < 0 Then
                Neg = True
                sexi = Math.Abs(sexi)
            End If
            ' Four decimals round away fractional seconds, so 14.45200016 becomes "14.4520".
            ' Minute and second digits are read at fixed positions after the dot, while degrees
            ' come from Math.Floor of the number.
            Dim FormattedSexi As String = sexi.ToString("0.0000", CultureInfo.InvariantCulture)

            Dim DotLoc As Integer = InStr(FormattedSexi, ".")
            Dim Degrees As Double = Math.Floor(sexi)
            Dim Minutes As Integer = CType(FormattedSexi.Substring(DotLoc, 2), Integer)
            Dim Seconds As Integer = CType(FormattedSexi.Substring(DotLoc + 2, 2), Integer)

            ' Two-digit fields can hold up to 99, so a field of 60 or more is carried once. For
            ' example, 14.4560 reads as 14°46'00" and gives 14.766667, and 360 degrees or more
            ' loses one turn.
            If Seconds >= 60 Then
                Seconds -= 60
                Minutes += 1
            End If
            If Minutes >= 60 Then
                Minutes -= 60
                Degrees += 1
            End If
            If Degrees >= 360 Then
                Degrees -= 360
            End If
            Dim DecimalDegrees As Double = Degrees + (Minutes / 60) + (Seconds / 3600)

            If Neg = True Then
                DecimalDegrees *= -1
            End If
            Return DecimalDegrees
        End Function

        Public Shared Function SexiToRad(ByVal sexi As Double) As Double
            Return (SexiToDD(sexi) * Math.PI) / 180
        End Function

        ''' <summary>
        ''' Converts SEXI (14.4520) to formatted DMS (14º 45' 20")
        ''' </summary>
        Public Shared Function SexiToFormatedDMS(ByVal Sexi As Double) As String
            Dim Neg As Boolean
            If Sexi < 0 Then
                Neg = True
                Sexi = Math.Abs(Sexi)
            End If
            ' Same parsing and carrying as SexiToDD; only the output differs, here 14.4520 becomes
            ' 14º 45' 20".
            Dim FormattedSexi As String = Sexi.ToString("0.0000", CultureInfo.InvariantCulture)
            Dim DotLoc As Integer = InStr(FormattedSexi, ".")
            Dim Degrees As Double = Math.Floor(Sexi)
            Dim Minutes As Integer = CType(FormattedSexi.Substring(DotLoc, 2), Integer)
            Dim Seconds As Integer = CType(FormattedSexi.Substring(DotLoc + 2, 2), Integer)

            If Seconds >= 60 Then
                Seconds -= 60
                Minutes += 1
            End If
            If Minutes >= 60 Then
                Minutes -= 60
                Degrees += 1
            End If
            If Degrees >= 360 Then
                Degrees -= 360
            End If

            Dim NegString As String = ""
            If Neg = True Then
                NegString = "-"
            End If

            Return NegString & Degrees.ToString & "º " & Format(Minutes, "00") & "' " & Format(Seconds, "00") & Chr(34).ToString

        End Function

        Public Shared Function SexiToFormatedDMS2(ByVal Sexi As Double) As String
            Dim Negative As Integer = 1
            If Sexi < 0 Then
                Negative = -1
                Sexi = Math.Abs(Sexi)
            End If

            ' Same parsing and carrying as SexiToDD, producing the hyphen form such as 14-45-20.
            Dim FormattedSexi As String = Sexi.ToString("0.0000", CultureInfo.InvariantCulture)
            Dim dot As Integer = InStr(FormattedSexi, ".")
            Dim Degree As Double = Math.Floor(Sexi)
            Dim Minute As Integer = CType(FormattedSexi.Substring(dot, 2), Integer)
            Dim Second As Integer = CType(FormattedSexi.Substring(dot + 2, 2), Integer)

            If Second >= 60 Then
                Second -= 60
                Minute += 1
            End If
            If Minute >= 60 Then
                Minute -= 60
                Degree += 1
            End If
            If Degree >= 360 Then
                Degree -= 360
            End If

            'Seconds whole number.
            Dim ssecs As String = Degree.ToString & "-" & Format(Minute, "00") & "-" & Format(Second, "00")
            If Negative = -1 Then
                ssecs = "-" & ssecs
            End If

            Return ssecs
        End Function

        Public Shared Function SexiToFormatedDMS3(ByVal Sexi As Double) As String
            Dim Neg As Boolean
            If Sexi < 0 Then
                Neg = True
                Sexi = Math.Abs(Sexi)
            End If
            ' Same parsing and carrying as SexiToDD, returning normalized packed text.
            Dim FormattedSexi As String = Sexi.ToString("0.0000", CultureInfo.InvariantCulture)
            Dim DotLoc As Integer = InStr(FormattedSexi, ".")
            Dim Degrees As Double = Math.Floor(Sexi)
            Dim Minutes As Integer = CType(FormattedSexi.Substring(DotLoc, 2), Integer)
            Dim Seconds As Integer = CType(FormattedSexi.Substring(DotLoc + 2, 2), Integer)

            If Seconds >= 60 Then
                Seconds -= 60
                Minutes += 1
            End If
            If Minutes >= 60 Then
                Minutes -= 60
                Degrees += 1
            End If
            If Degrees >= 360 Then
                Degrees -= 360
            End If

            Dim NegString As String = ""
            If Neg = True Then
                NegString = "-"
            End If

            ' Carries are written back into the digits, so 14.4560 becomes "14.4600".
            Return (NegString & Degrees.ToString & "." & Format(Minutes, "00") & Format(Seconds, "00"))
        End Function

    End Class
End Namespace
