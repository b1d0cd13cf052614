''' <summary>
''' Startable RPC server exposing its connections and sending an event context, with an optional
''' subset of connections.
''' </summary>
Public Interface IRpcServer
	Inherits IStartShutdown

	ReadOnly Property Connections() As IReadOnlyList(Of IServerConnection)

	Sub SendEvent(ByRef rpcContext As RpcContext, Optional connections As IEnumerable(Of IServerConnection) = Nothing)

End Interface
