''' <summary>
''' Connection states, carried by IConnection.StatusChanged and IConnectionStatus streams.
''' </summary>
Public Enum ConnectionStatus
	Closed
	OnError
	Listening
	Connecting
	Connected
	NotStarted
End Enum
