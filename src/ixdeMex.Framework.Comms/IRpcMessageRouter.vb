Public Interface IRpcMessageRouter

	''' <summary>
	''' Routes incoming Rpc messages. Returns Nothing (null) if there is no response.
	''' </summary>
	''' <param name="messageType">The RPC message type</param>
	''' <param name="rpcContext">The RpcContext. Params should be updated accordingly.</param>
	''' <param name="connection">The ServerConnection that made the request.</param>
	Function RouteIncoming(messageType As MessageType, ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse

	''' <summary>
	''' Returns the connections to send to, which may differ from those passed in; rpcContext is
	''' ByRef and may be rewritten.
	''' </summary>
	Function RouteOutgoing(messageType As MessageType, ByRef rpcContext As RpcContext, connections As IEnumerable(Of IServerConnection)) As IEnumerable(Of IServerConnection)

End Interface
