''' <summary>
''' Decides whether a handler may serve a request from a connection, and invokes it to get the
''' response.
''' </summary>
Public Interface IRequestHandlerInvoker

	Function CanInvoke(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As Boolean
	Function InvokeHandler(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As IResponse

End Interface
