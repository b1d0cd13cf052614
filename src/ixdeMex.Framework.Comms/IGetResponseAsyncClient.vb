''' <summary>
''' Cancellable asynchronous request call whose response type is inferred from the request.
''' </summary>
Public Interface IGetResponseAsyncClient

	Function GetResponseAsync(Of TResponse As {IResponse})(request As IRequest(Of TResponse), Optional cancelToken As Threading.CancellationToken = Nothing) As Task(Of TResponse)

End Interface
