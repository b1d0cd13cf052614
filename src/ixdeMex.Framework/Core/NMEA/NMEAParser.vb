' Checks an NMEA sentence's checksum, then builds a parsed sentence from its type; anything
' failing the check or not GGA yields Nothing.
Imports System.Text
Imports System.Linq


Namespace Core.NMEA
Public Class NMEAParser

    Shared Function ParseNMEA(ByVal sentence As String) As NMEASentenceBase
        If Not NMEAParser.EvaluateNMEAChecksum(sentence) Then Return Nothing

        ' Skips the "$" and talker prefix, e.g. "$GPGGA,..." gives "GGA".
        Dim sentenceIdent As String = sentence.Substring(3, 3)
        If sentenceIdent = "GGA" Then
            Return New NMEAGGASentence(sentence)
        Else
            Return Nothing
        End If

    End Function

    '''<summary>
    '''Evaluates the Checksum of a NMEA message
    '''</summary>
    Protected Shared Function EvaluateNMEAChecksum(ByVal nmeaMessage As String) As Boolean
        Dim checksum As Byte = 0
        Dim nmeaBytes() = Encoding.ASCII.GetBytes(nmeaMessage)

        ' XORs each byte after "$" up to the one before "*", assuming a "*hh" plus CR LF ending.
        For i As Integer = 1 To nmeaBytes.Count - 6
            checksum = checksum Xor nmeaBytes(i)
        Next

        If nmeaMessage.Length < 4 Then Return False
        Dim HexChecksum = nmeaMessage.Substring(nmeaMessage.Length - 4, 2)
        ' Gives two uppercase hex digits, e.g. 0x47 becomes "47", so lowercase checksums fail.
        Dim ComputedChecksum = BitConverter.ToString(New Byte() {checksum})
        Return HexChecksum = ComputedChecksum
    End Function

End Class
End Namespace
