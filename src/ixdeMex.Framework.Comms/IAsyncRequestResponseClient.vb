' Contract for sending a request and awaiting its typed response, with cancellation.
Imports System.Threading

Public Interface IAsyncRequestResponseClient

    Function GetResponseAsync(Of TResponse As IResponse)(request As IRequest(Of TResponse), cancelToken As CancellationToken) As Task(Of TResponse)

End Interface
