Imports ixdeMex.Framework.Core

Public Module CustomParsing

    Public Function FindByteSentencesInBuffer(LocalBuffer As List(Of Byte), StartBytes As Byte(), EndBytes As Byte(), NumOfCharsAfterEndToRetrieve As Integer) As BufferSearchReturnData
        Dim FoundStrings As New List(Of Byte())
        Dim Bytesremove As Integer = 0

        'First find Start bytes (Faster than finding End bytes and probably more accurate)
        Dim SentenceStartIndex As Integer = If(StartBytes Is Nothing OrElse StartBytes.Count = 0, 0, -1)
        If StartBytes IsNot Nothing Then
            If StartBytes.Count > 0 Then
                SentenceStartIndex = LocalBuffer _
                        .FindAllIndexOf(StartBytes) _
                        .DefaultIfEmpty(-1) _
                        .First()
            End If
        End If

        'Now find End bytes
        Dim SentenceEndIndex As Integer = LocalBuffer _
                    .FindAllIndexOf(EndBytes) _
                    .Where(Function(i) i >= SentenceStartIndex) _
                    .DefaultIfEmpty(-1) _
                    .First()

        If SentenceStartIndex > -1 Then
            'At least a partial or full sentence has been found
            If SentenceEndIndex > -1 Then
                'A full sentence has been found
                Dim SubBuff As List(Of Byte) = LocalBuffer.SubList(SentenceStartIndex, SentenceEndIndex - SentenceStartIndex + EndBytes.Length + NumOfCharsAfterEndToRetrieve)
                Dim FoundString As Byte() = SubBuff.ToArray
                FoundStrings.Add(FoundString)
                Bytesremove = SentenceEndIndex + EndBytes.Length + NumOfCharsAfterEndToRetrieve
            Else
                'Start of sentence found but end not, therefore don't remove ay bytes since end may not yet be there
                Bytesremove = 0
            End If
        Else
            'No start of sentence found, ignore the full sentence and remove the end bytes index
            Bytesremove = If(SentenceEndIndex > -1, SentenceEndIndex + EndBytes.Length + NumOfCharsAfterEndToRetrieve, 0)
        End If

        Dim RemainingBuffer As List(Of Byte) = If(Bytesremove <= 0, LocalBuffer, LocalBuffer.SubList(Bytesremove))
        Return New BufferSearchReturnData(Bytesremove, RemainingBuffer, FoundStrings)
    End Function
End Module
