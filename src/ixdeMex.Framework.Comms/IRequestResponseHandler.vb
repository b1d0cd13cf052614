''' <summary>
''' Synchronous handler turning an IRequest into an IResponse.
''' </summary>
Public Interface IRequestResponseHandler

	Function GetResponse(request As IRequest) As IResponse

End Interface
