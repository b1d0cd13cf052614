''' <summary>
''' Startable server raising received bytes together with their connection, exposing its connections
''' and a pluggable buffer-search delegate.
''' </summary>
Public Interface ICommsServer
	Inherits IStartShutdown

	Event NewDataReceived(connection As IServerConnection, data() As Byte)

	Property SentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData)

	ReadOnly Property Connections As IReadOnlyList(Of IServerConnection)

End Interface
