''' <summary>
''' Marker naming the request and response types a handler takes; AssemblyRequestToTypedHandlerMap
''' reads the request type from it.
''' </summary>
Public Interface ITypedRequestHandler(Of TRequest As IRequest(Of TResponse), TResponse As IResponse)
	Inherits IRequestHandler
End Interface
