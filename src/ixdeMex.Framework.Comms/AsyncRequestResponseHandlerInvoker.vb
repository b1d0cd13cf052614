''' <summary>
''' Adapts handlers that produce their response asynchronously to the synchronous invoker contract.
''' CanInvoke accepts only handlers that implement IAsyncRequestResponseHandler. InvokeHandler casts
''' the handler to that interface, so it relies on CanInvoke having returned True, and then waits
''' for the response task.
''' </summary>
Public Class AsyncRequestResponseHandlerInvoker
    Implements IRequestHandlerInvoker

    Public Function CanInvoke(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As Boolean Implements IRequestHandlerInvoker.CanInvoke
        Return TypeOf handler Is IAsyncRequestResponseHandler
    End Function

    Public Overridable Function InvokeHandler(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As IResponse Implements IRequestHandlerInvoker.InvokeHandler
        Try
            ' Blocks the calling thread until the handler's task finishes; GetResult surfaces the
            ' task's exception itself rather than an AggregateException wrapper.
            Return CType(handler, IAsyncRequestResponseHandler).GetResponseAsync(request).ConfigureAwait(False).GetAwaiter.GetResult
        Catch ex As Exception
            ' An exception that has an inner exception is rethrown as it is, inner exception included.
            If ex.InnerException Is Nothing Then
                Throw ex
            Else
                Throw
            End If
        End Try
    End Function
End Class
