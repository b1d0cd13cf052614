''' <summary>
''' Invoker that accepts only handlers implementing IRequestResponseHandler and calls their
''' synchronous GetResponse; neither the request nor the connection affects CanInvoke.
''' </summary>
Public Class RequestResponseHandlerInvoker
    Implements IRequestHandlerInvoker

    Public Function CanInvoke(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As Boolean Implements IRequestHandlerInvoker.CanInvoke
        Return TypeOf handler Is IRequestResponseHandler
    End Function

    Public Function InvokeHandler(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As IResponse Implements IRequestHandlerInvoker.InvokeHandler
        Return DirectCast(handler, IRequestResponseHandler).GetResponse(request)
    End Function
End Class
