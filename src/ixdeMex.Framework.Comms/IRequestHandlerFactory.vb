''' <summary>
''' Creates a request handler from its type and a context object.
''' </summary>
Public Interface IRequestHandlerFactory

	Function Create(handlerType As Type, context As Object) As IRequestHandler

End Interface
