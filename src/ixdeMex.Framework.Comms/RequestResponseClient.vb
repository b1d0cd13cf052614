Imports System.Threading

Public Class RequestResponseClient
    Implements IRequestResponseClient, IConnectAsyncClient

    ''' <summary>
    ''' Does all transport and connection work; this class only adapts the request/response calls
    ''' onto it.
    ''' </summary>
    Private ReadOnly _rpcClient As IRpcClient

    Public Sub New(ByVal rpcClient As IRpcClient)
        If rpcClient Is Nothing Then Throw New ArgumentNullException(NameOf(rpcClient))
        Me._rpcClient = rpcClient
    End Sub

    Public Function ConnectAsync(Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task Implements IConnectAsyncClient.ConnectAsync
        Return Me._rpcClient.ConnectAsync(cancelToken)
    End Function

    Public Function DisconnectAsync(Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task Implements IConnectAsyncClient.DisconnectAsync
        Return Me._rpcClient.DisconnectAsync(cancelToken)
    End Function

    Public Function GetResponse(Of TResponse As IResponse)(ByVal request As IRequest(Of TResponse)) As TResponse Implements IRequestResponseClient.GetResponse
        ' Blocks the calling thread until the async call completes. GetResult rethrows the
        ' original exception rather than an AggregateException.
        Return Me.GetResponseAsync(request).GetAwaiter().GetResult()
    End Function

    Public Function GetResponseAsync(Of TResponse As IResponse)(ByVal request As IRequest(Of TResponse), Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task(Of TResponse) Implements IRequestResponseClient.GetResponseAsync
        ' The remote side must expose a method named "GetResponse" that takes the request as its
        ' single argument. The result is deserialized as TResponse.
        Return Me._rpcClient.InvokeAsync(Of TResponse)("GetResponse", New Object() {request}, cancelToken)
    End Function

End Class
