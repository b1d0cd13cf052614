''' <summary>
''' Marker for handlers that a router creates and calls.
''' </summary>
Public Interface IRequestHandlerSource
	Inherits IRequestHandler
End Interface
