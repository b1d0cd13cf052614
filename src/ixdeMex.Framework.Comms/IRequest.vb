Public Interface IRequest

	''' <summary>
	''' Lets code that holds only IRequest learn the expected response type.
	''' </summary>
	Function GetResponseType() As Type

End Interface

''' <summary>
''' Ties a request to its response type, so GetResponse(request) infers TResponse.
''' </summary>
Public Interface IRequest(Of TResponse As IResponse)
	Inherits IRequest
End Interface
