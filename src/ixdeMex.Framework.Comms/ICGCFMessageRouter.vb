''' <summary>
''' Router taking message type, method name, arguments and a TCP connection, returning an untyped
''' object.
''' </summary>
Public Interface ICGCFMessageRouter

	Function Route(messageType As MessageType, methodName As String, params() As Object, connection As TCPMultiServerConnection) As Object

End Interface
