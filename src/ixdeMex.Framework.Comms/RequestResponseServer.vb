''' <summary>
''' Passes lifecycle calls and events on to a set of RPC servers. Start and Shutdown call each
''' server in enumeration order. Both event methods wrap the event in a single RpcContext named
''' "ServerEvent", and every server receives that same context.
''' </summary>
Public Class RequestResponseServer
    Implements IRequestResponseServer

    ''' <summary>
    ''' The sequence is enumerated again on every call, so a lazily evaluated sequence is re-run
    ''' each time.
    ''' </summary>
    Private ReadOnly _servers As IEnumerable(Of IRpcServer)

    Public Sub New(servers As IEnumerable(Of IRpcServer))
        If servers Is Nothing Then
            Throw New ArgumentNullException(NameOf(servers))
        End If

        _servers = servers
    End Sub

    Public Sub Start() Implements IRequestResponseServer.Start
        For Each server In _servers
            ' An exception from one server ends the loop, so the servers after it are not started;
            ' Shutdown and the event loops behave the same way.
            server.Start()
        Next
    End Sub

    Public Sub Shutdown() Implements IRequestResponseServer.Shutdown
        For Each server In _servers
            server.Shutdown()
        Next
    End Sub

    Public Sub SendEvent(Of TEvent As IServerEvent)(sourceEvent As TEvent) Implements IRequestResponseServer.SendEvent
        Dim context As New RpcContext("ServerEvent", sourceEvent)

        For Each server In _servers
            server.SendEvent(context, Nothing)
        Next
    End Sub

    Public Sub SendRegisteredEvent(Of TEvent As IRegisterableEvent(Of TRegistration), TRegistration As IEventRegistration)(sourceEvent As TEvent, registration As TRegistration) _
        Implements IRequestResponseServer.SendRegisteredEvent
        ' The registration travels inside the same context as the event, so each server gets both
        ' together.
        Dim context As New RpcContext("ServerEvent", sourceEvent, registration)

        For Each server In _servers
            server.SendEvent(context, Nothing)
        Next
    End Sub
End Class
