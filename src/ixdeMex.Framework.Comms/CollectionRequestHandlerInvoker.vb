''' <summary>
''' Composite invoker that tries its invokers in array order and lets the first one whose CanInvoke
''' is true run the handler; CanInvoke is true when any of them accepts.
''' </summary>
Public Class CollectionRequestHandlerInvoker
    Implements IRequestHandlerInvoker

    Private ReadOnly _Invokers As IRequestHandlerInvoker()

    Sub New(invokers As IRequestHandlerInvoker())
        If (invokers Is Nothing) Then
            Throw New ArgumentNullException(NameOf(invokers))
        End If

        _Invokers = invokers
    End Sub

    Public Function CanInvoke(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As Boolean Implements IRequestHandlerInvoker.CanInvoke
        Return _Invokers.Any(Function(x) x.CanInvoke(handler, request, connection))
    End Function

    Public Function InvokeHandler(handler As IRequestHandler, request As IRequest, connection As IServerConnection) As IResponse Implements IRequestHandlerInvoker.InvokeHandler
        For Each invoker In _Invokers
            ' Each candidate's CanInvoke is evaluated again here, so InvokeHandler doesn't depend
            ' on an earlier CanInvoke call.
            If Not invoker.CanInvoke(handler, request, connection) Then Continue For
            Return invoker.InvokeHandler(handler, request, connection)
        Next

        ' Nothing comes back when no invoker accepts, which includes an empty array.
        Return Nothing
    End Function
End Class
