''' <summary>
''' Frame codec whose ParseBuffer has the same signature as the SentenceSearch delegates of comms
''' clients and servers.
''' </summary>
Public Interface IProtocol

	Function EncodeFrame(ByRef frame As ProtocolFrame) As Byte()
	Function DecodeFrame(frame() As Byte) As ProtocolFrame
	Function ParseBuffer(InputBuffer As List(Of Byte)) As BufferSearchReturnData
End Interface
