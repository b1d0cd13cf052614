''' <summary>
''' Client contract for cancellable asynchronous connect and disconnect.
''' </summary>
Public Interface IConnectAsyncClient

	Function ConnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task
	Function DisconnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task

End Interface
