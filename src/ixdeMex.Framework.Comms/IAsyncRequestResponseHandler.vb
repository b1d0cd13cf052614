''' <summary>
''' Request handler producing its IResponse asynchronously from an IRequest.
''' </summary>
Public Interface IAsyncRequestResponseHandler
	Inherits IRequestHandler

	Function GetResponseAsync(request As IRequest) As Task(Of IResponse)
End Interface
