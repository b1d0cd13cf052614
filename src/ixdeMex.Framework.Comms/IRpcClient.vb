''' <summary>
''' RPC client contract: cancellable connect and disconnect, plus invoking a remote method by name
''' with an argument array, either with no result or with a typed result T.
''' </summary>
Public Interface IRpcClient

	Function ConnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task
	Function DisconnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task

	Function InvokeAsync(methodName As String, parameters() As Object, Optional cancelToken As Threading.CancellationToken = Nothing) As Task
	Function InvokeAsync(Of T)(methodName As String, parameters() As Object, Optional cancelToken As Threading.CancellationToken = Nothing) As Task(Of T)

End Interface
