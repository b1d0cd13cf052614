Imports System.Threading

Public Class RequestResponseClient
    Implements IRequestResponseClient

    Private ReadOnly _rpcClient As IRpcClient

    Public Sub New(ByVal rpcClient As IRpcClient)
        If rpcClient Is Nothing Then Throw New ArgumentNullException(NameOf(rpcClient))
        Me._rpcClient = rpcClient
    End Sub

    Public Function ConnectAsync(Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task Implements IDisposableClient.ConnectAsync
        Return Me._rpcClient.ConnectAsync(cancelToken)
    End Function

    Public Function DisconnectAsync(Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task Implements IDisposableClient.DisconnectAsync
        Return Me._rpcClient.DisconnectAsync(cancelToken)
    End Function

    Public Function GetResponseAsync(Of TResponse As IResponse)(ByVal request As IRequest(Of TResponse), Optional ByVal cancelToken As CancellationToken = Nothing) As Tasks.Task(Of TResponse) Implements IRequestResponseClient.GetResponseAsync
        Return Me._rpcClient.InvokeAsync(Of TResponse)("GetResponse", New Object() {request}, cancelToken)
    End Function

End Class
