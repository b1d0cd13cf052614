Public Class CALVIZOProtocol
    Implements IProtocol

    Private Shared ReadOnly _SyncBytes As Byte() = {170, 68, 18}
    Private Shared ReadOnly _ReservedBytes(15) As Byte

    Public Function EncodeFrame(ByRef frame As ProtocolFrame) As Byte() Implements IProtocol.EncodeFrame

        Dim newFrame As New List(Of Byte)
        'Add 3 bytes SYNC
        newFrame.AddRange(_SyncBytes)
        'Add 1 byte MESSAGE TYPE
        newFrame.Add(CByte(frame.MessageType))
        'Add 1 byte PAYLOAD FORMAT
        newFrame.Add(CByte(frame.PayloadFormat))
        'Add 4 bytes PAYLOAD LENGTH
        newFrame.AddRange(BitConverter.GetBytes(Convert.ToUInt32(frame.Payload.Length)))
        'Add 8 bytes TRANSACTION ID
        newFrame.AddRange(BitConverter.GetBytes(frame.TransactionID))
        'Add 16 bytes RESERVED
        newFrame.AddRange(_ReservedBytes)
        'Add PAYLOAD
        newFrame.AddRange(frame.Payload)
        'Compute CRC (bytes up until CRC)
        newFrame.AddRange(Checksum.CalculateBlockCRC32(newFrame.ToArray))

        Return newFrame.ToArray

    End Function

    Public Function DecodeFrame(ByVal frame As Byte()) As ProtocolFrame Implements IProtocol.DecodeFrame

        Dim mt As Byte = frame(3)
        Dim pf As Byte = frame(4)
        Dim transactionId As Int64 = BitConverter.ToInt64(frame, 9)
        Dim payload(CInt(BitConverter.ToUInt32(frame, 5)) - 1) As Byte
        Array.Copy(frame, 33, payload, 0, payload.Length)

        Return New ProtocolFrame(CType(mt, MessageType), CType(pf, PayloadFormat), transactionId, payload)

    End Function

    Public Function ParseBuffer(ByVal InputBuffer As List(Of Byte)) As BufferSearchReturnData Implements IProtocol.ParseBuffer

        Dim myBufferToCheck() As Byte
        Dim buffSearch As New BufferSearchReturnData

        Do While InputBuffer.Count > 0

            'Check that we have enough data to look for the 3 SYNC bytes
            If InputBuffer.Count < 3 Then
                buffSearch.RemainingBuffer = InputBuffer
                Return buffSearch
            End If

            'Find the start of the next CALVIZO packet.
            Dim FoundStart As Boolean = False
            Do Until FoundStart

                If InputBuffer.Count < 3 Then
                    buffSearch.RemainingBuffer = InputBuffer
                    Return buffSearch
                Else
                    If CALVIZOPacket.HasSyncBytes(InputBuffer) Then
                        FoundStart = True
                    Else
                        InputBuffer.RemoveAt(0)
                    End If
                End If
            Loop

            If InputBuffer.Count < 33 Then
                ' We have a SYNC, but we don't have the full header yet.
                buffSearch.RemainingBuffer = InputBuffer
                Return buffSearch
            End If

            'Get the amount of data in the buffer to use
            myBufferToCheck = InputBuffer.ToArray

            'Grab the payload length
            Dim payloadLength As UInteger = BitConverter.ToUInt32(myBufferToCheck, 5)

            'Check that we have enough data for the payload and the CRC
            If InputBuffer.Count < (33 + payloadLength + 4) Then
                ' Not enough data to process
                buffSearch.RemainingBuffer = InputBuffer
                Return buffSearch
            End If

            ' Get the data from the beginning of the buffer to the end of the CRC
            Dim newString(33 + CInt(payloadLength) + 4 - 1) As Byte
            Array.Copy(myBufferToCheck, 0, newString, 0, newString.Length)

            'Add the string to the list of found strings
            buffSearch.FoundStrings.Add(newString)

            'Remove the data from the buffer
            InputBuffer.RemoveRange(0, newString.Length)
        Loop

        Return buffSearch

    End Function

    Private Function GetTimeout(ByVal defaultTimeout As TimeSpan, ByRef parameters As Object()) As TimeSpan

        Dim customTimeout As CALVIZOCustomTimeout = parameters?.OfType(Of CALVIZOCustomTimeout).FirstOrDefault
        If customTimeout IsNot Nothing Then
            parameters = parameters.Where(Function(x) Not TypeOf (x) Is CALVIZOCustomTimeout).ToArray
            Return TimeSpan.FromMilliseconds(customTimeout.CustomTimeout)
        Else
            Return defaultTimeout
        End If

    End Function

End Class
