Imports Xunit

''' <summary>
''' A response type with a Shared field beside its instance property; the router test below relies
''' on a response of this shape still coming back as an error response.
''' </summary>
Public Class CountResponse
	Inherits Response
	Public Shared ReadOnly DefaultLabel As String = "count"
	Public Property Count As Integer
End Class

''' <summary>
''' No handler for this request exists in the test assembly, so routing it reaches the
''' not-registered path.
''' </summary>
Public Class CountRequest
	Inherits Request(Of CountResponse)
End Class

Public Class CALVIZOPacketTests

	<Fact>
	Public Sub FramesInAStreamAreFoundAndParsedBack()
		Dim call1 As New CALVIZOPacket(MessageType.FunctionCall_ClientToServer, PayloadFormat.GZip, 42) With {.PayloadBytes = {1, 2, 3}}
		Dim event1 As New CALVIZOPacket(MessageType.Event_ServerToClient, PayloadFormat.UnEncrypted, 0) With {.PayloadBytes = Text.Encoding.UTF8.GetBytes("event")}
		Dim partial1 = (New CALVIZOPacket(MessageType.FunctionReply_ServerToClient, PayloadFormat.UnEncrypted, 7) With {.PayloadBytes = {9, 9, 9, 9}}).ToBytes()

		' Two stray bytes come before the first frame, and the parser has to skip them to find
		' where the frame starts.
		Dim stream As New List(Of Byte) From {&H1, &H2}
		stream.AddRange(call1.ToBytes())
		stream.AddRange(event1.ToBytes())
		' Only the first 20 bytes of the third frame are appended, so that frame cannot be
		' complete.
		stream.AddRange(partial1.Take(20))

		Dim result = CALVIZOPacket.ParseBuffer(stream)

		Assert.Equal(2, result.FoundStrings.Count)
		' A three-byte payload gives a 40-byte frame, 33 + 3 + 4.
		Assert.Equal(33 + 3 + 4, result.FoundStrings(0).Length)
		Dim parsed = CALVIZOPacket.FromBytes(result.FoundStrings(0))
		Assert.Equal(MessageType.FunctionCall_ClientToServer, parsed.PacketType)
		Assert.Equal(PayloadFormat.GZip, parsed.PayloadFormat)
		Assert.Equal(42L, parsed.TransactionID)
		Assert.Equal(New Byte() {1, 2, 3}, parsed.PayloadBytes)
		Assert.Equal("event", Text.Encoding.UTF8.GetString(CALVIZOPacket.FromBytes(result.FoundStrings(1)).PayloadBytes))
		' The unfinished frame waits for the rest of its bytes.
		Assert.Equal(partial1.Take(20).ToArray(), result.RemainingBuffer.ToArray())
	End Sub

	<Fact>
	Public Sub BytesWithoutTheSyncPrefixAreDropped()
		Dim frame = (New CALVIZOPacket(MessageType.FunctionReply_ServerToClient, PayloadFormat.UnEncrypted, 1) With {.PayloadBytes = {5}}).ToBytes()
		' Overwriting byte 2 breaks the sync prefix, so no frame can be recognised.
		frame(2) = &H13

		Dim result = CALVIZOPacket.ParseBuffer(frame.ToList())

		Assert.Empty(result.FoundStrings)
		' The unmatched bytes are dropped, and fewer than three are left behind.
		Assert.True(result.RemainingBuffer.Count < 3)
	End Sub

	<Fact>
	Public Sub UnhandledRequestWhoseResponseHasSharedFieldsComesBackAsErrorResponse()
		' The handler map scans this test assembly, which holds no handler for CountRequest.
		Dim router As New RequestRouter(New AssemblyRequestToTypedHandlerMap(GetType(CALVIZOPacketTests).Assembly), New ActivatorRequestHandlerFactory, New RequestResponseHandlerInvoker)
		Dim response = router.Route(New CountRequest, Nothing)
		Assert.IsType(Of CountResponse)(response)
		' The missing handler is reported inside the typed response's Exception rather than thrown
		' to the caller.
		Assert.Contains("RequestHandlerNotRegisteredException", response.Exception.ExceptionType)
	End Sub

End Class
