''' <summary>
''' Byte-sized RPC message kinds: Undefined is 0, and the rest follow as 1 through 5.
''' </summary>
Public Enum MessageType As Byte
	Undefined = 0

	FunctionCall_ClientToServer
	MethodCall_ClientToServer
	FunctionReply_ServerToClient
	Event_ServerToClient
	Event_ClientToServer
End Enum
