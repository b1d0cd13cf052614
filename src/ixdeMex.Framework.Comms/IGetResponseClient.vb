''' <summary>
''' Synchronous request call whose response type is inferred from the request.
''' </summary>
Public Interface IGetResponseClient

	Function GetResponse(Of TResponse As {IResponse})(request As IRequest(Of TResponse)) As TResponse

End Interface
