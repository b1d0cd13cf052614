''' <summary>An alternative router that implements the standard GetResponse function and
''' relies on a IRequestRouter for responses, as well as manages event handler registrations
''' for a server via the IEventRegistrationService.</summary>
Public Class RequestResponseRpcMessageRouter
    Implements IRpcMessageRouter

    ''' <summary>
    ''' Answers GetResponse calls and receives both the request and the calling connection.
    ''' </summary>
    Private ReadOnly _requestRouter As IRequestRouter
    ''' <summary>
    ''' Tracks which connections listen to which event registration and method name; it is used when
    ''' clients subscribe and when server events are sent.
    ''' </summary>
    Private ReadOnly _eventRegistrationService As IEventRegistrationService

    Public Sub New(requestRouter As IRequestRouter, eventRegistrationService As IEventRegistrationService)
        If requestRouter Is Nothing Then
            Throw New ArgumentNullException("requestRouter")
        End If
        If eventRegistrationService Is Nothing Then
            Throw New ArgumentNullException("eventRegistrationService")
        End If

        _requestRouter = requestRouter
        _eventRegistrationService = eventRegistrationService
    End Sub

    ''' <summary>
    ''' Only function calls are accepted; client-raised events throw NotSupportedException with this
    ''' router.
    ''' </summary>
    Public Function RouteIncoming(messageType As MessageType, ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse Implements IRpcMessageRouter.RouteIncoming
        Select Case messageType
            Case MessageType.FunctionCall_ClientToServer
                Return RouteFunctionCall(rpcContext, connection)
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    Public Function RouteOutgoing(messageType As MessageType, ByRef rpcContext As RpcContext, connections As IEnumerable(Of IServerConnection)) As IEnumerable(Of IServerConnection) Implements IRpcMessageRouter.RouteOutgoing
        Select Case messageType
            Case MessageType.Event_ServerToClient
                Return RouteEvent(rpcContext, connections)
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    Private Function RouteFunctionCall(ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse
        ' The method name is matched exactly and case-sensitively against the two supported
        ' operations, and any other name throws.
        Select Case rpcContext.MethodName
            Case "GetResponse"
                Return GetResponse(rpcContext, connection)
            Case "SetEventRegistration"
                Return SetEventRegistration(rpcContext, connection)
            Case Else
                Throw New Exception([String].Format("A server method could not be found for the remotely called method '{0}' with params {1}", rpcContext.MethodName, rpcContext.Parameters))
        End Select
    End Function

    Private Function GetResponse(ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse
        ' The first parameter must be an IRequest; any further parameters are ignored.
        If rpcContext.Parameters.Length = 0 OrElse Not (TypeOf rpcContext.Parameters(0) Is IRequest) Then
            Throw New Exception("GetResponse requires an IRequest")
        End If

        Dim request As IRequest = DirectCast(rpcContext.Parameters(0), IRequest)
        ' The router's response is wrapped even when it is Nothing, so HasResponse is still True.
        Dim response As IResponse = _requestRouter.Route(request, connection)
        Return New RouteResponse(response)
    End Function

    Private Function SetEventRegistration(ByRef rpcContext As RpcContext, connection As IServerConnection) As RouteResponse
        ' The expected parameters are, in order, an IEventRegistration, a method name String and a
        ' Boolean that is True to subscribe and False to unsubscribe; fewer than three parameters,
        ' or any wrong type, throws.
        If rpcContext.Parameters.Length < 3 OrElse Not (TypeOf rpcContext.Parameters(0) Is IEventRegistration) OrElse Not (TypeOf rpcContext.Parameters(1) Is String) OrElse Not (TypeOf rpcContext.Parameters(2) Is Boolean) Then
            Throw New Exception("SetEventRegistration requires an IEventRegistration")
        End If

        Dim eventRegistration As IEventRegistration = DirectCast(rpcContext.Parameters(0), IEventRegistration)
        Dim methodName As String = DirectCast(rpcContext.Parameters(1), String)
        Dim register As Boolean = DirectCast(rpcContext.Parameters(2), Boolean)

        If register Then
            ' The calling connection is the one subscribed, keyed by registration and method name.
            _eventRegistrationService.Add(connection, eventRegistration, methodName)
        Else
            _eventRegistrationService.Remove(connection, eventRegistration, methodName)
        End If

        ' Empty reports a handled call with a Nothing result, unlike None, which has HasResponse
        ' False.
        Return RouteResponse.Empty
    End Function

    Private Function RouteEvent(ByRef rpcContext As RpcContext, connections As IEnumerable(Of IServerConnection)) As IEnumerable(Of IServerConnection)
        ' Events whose second parameter is an IEventRegistration go only to the connections
        ' subscribed to that registration and the event's method name.
        If rpcContext.Parameters.Length >= 2 AndAlso TypeOf rpcContext.Parameters(1) Is IEventRegistration Then
            Dim eventRegistration As IEventRegistration = DirectCast(rpcContext.Parameters(1), IEventRegistration)
            connections = _eventRegistrationService.GetConnections(eventRegistration, rpcContext.MethodName)
        End If
        ' Without a registration in the second parameter, every connection passed in is returned
        ' unchanged.
        Return connections
    End Function
End Class
