Imports System.Text
Imports ixdeMex.Framework.CommsV2
Imports Xunit

Public Class CustomParsingTests

    ''' <summary>
    ''' Bytes returns a List(Of Byte) because the second test appends to the same buffer between
    ''' calls.
    ''' </summary>
    Private Shared Function Bytes(text As String) As List(Of Byte)
        Return Encoding.ASCII.GetBytes(text).ToList()
    End Function

    <Fact>
    Public Sub FindByteSentencesInBuffer_SplitsSentencesAndKeepsTheRest()
        ' The "xx" before the first start byte is dropped, and "$C," has no end yet, so it stays
        ' as the remainder.
        Dim buffer = Bytes("xx$A,1*" & vbCrLf & "$B,2*" & vbCrLf & "$C,")

        Dim found = CustomParsing.FindByteSentencesInBuffer(buffer, Encoding.ASCII.GetBytes("$"), Encoding.ASCII.GetBytes(vbCrLf))

        Assert.Equal({"$A,1*" & vbCrLf, "$B,2*" & vbCrLf}, found.FoundStrings.Select(Function(s) Encoding.ASCII.GetString(s)).ToArray())
        Assert.Equal("$C,", Encoding.ASCII.GetString(found.RemainingBuffer.ToArray()))
    End Sub

    <Fact>
    Public Sub FindByteSentencesInBuffer_WaitsForTrailingBytesAndEnd()
        Dim startBytes = Encoding.ASCII.GetBytes("$")
        Dim endBytes = Encoding.ASCII.GetBytes("*")

        Dim noEnd = Bytes("$A,1,2,3")
        ' The last argument asks for two bytes after the end marker; with no end at all, the
        ' result is Nothing rather than an empty result.
        Assert.Null(CustomParsing.FindByteSentencesInBuffer(noEnd, startBytes, endBytes, 2))

        Dim buffer = Bytes("$A,1*4")
        ' The "*" end is present but only one of the two trailing bytes has arrived, so the result
        ' is Nothing again and the buffer keeps all 6 bytes for the next call.
        Assert.Null(CustomParsing.FindByteSentencesInBuffer(buffer, startBytes, endBytes, 2))
        Assert.Equal(6, buffer.Count)

        buffer.AddRange(Bytes("7$B"))
        ' With "7" appended, "$A,1*47" is complete, and "$B" starts the next sentence and comes
        ' back as the remainder.
        Dim found = CustomParsing.FindByteSentencesInBuffer(buffer, startBytes, endBytes, 2)
        Assert.Equal("$A,1*47", Encoding.ASCII.GetString(found.FoundStrings.Single()))
        Assert.Equal("$B", Encoding.ASCII.GetString(found.RemainingBuffer.ToArray()))
    End Sub

End Class
