' Receives call frames from client connections and passes each decoded call to the message router.
' When the router returns a response, it sends that response back as a reply frame on the same
' connection. The reply carries the request's transaction ID and payload format. SendEvent pushes
' server events to a set of connections chosen by the router. Incoming data is handled only
' between Start and Shutdown.
Imports System.Threading

Public Class RpcServer
    Implements IRpcServer

    Private _server As ICommsServer
    Private _protocol As IProtocol
    Private _payloadFormatterService As IPayloadFormatterService
    Private _messageRouter As IRpcMessageRouter
    Private _IsStarted As Boolean
    ''' <summary>
    ''' Events count their transaction IDs separately from the IDs that clients give their calls.
    ''' </summary>
    Private _eventTransactionID As Long
    ''' <summary>
    ''' Events always use this format, while replies reuse the format of the request they answer.
    ''' </summary>
    Private ReadOnly _eventPayloadFormat As PayloadFormat = PayloadFormat.UnEncrypted

    Public Sub New(server As ICommsServer, protocol As IProtocol, payloadFormatterService As IPayloadFormatterService, messageRouter As IRpcMessageRouter)
        If (server Is Nothing) Then Throw New ArgumentNullException(NameOf(server))
        If (protocol Is Nothing) Then Throw New ArgumentNullException(NameOf(protocol))
        If (payloadFormatterService Is Nothing) Then Throw New ArgumentNullException(NameOf(payloadFormatterService))
        If (messageRouter Is Nothing) Then Throw New ArgumentNullException(NameOf(messageRouter))
        Me._server = server
        Me._protocol = protocol
        Me._payloadFormatterService = payloadFormatterService
        Me._messageRouter = messageRouter

        Me._server.SentenceSearch = AddressOf Me._protocol.ParseBuffer
    End Sub

#Region "Properties - Public"

    Public ReadOnly Property IsStarted As Boolean
        Get
            Return Me._IsStarted
        End Get
    End Property

    Public ReadOnly Property Connections As IReadOnlyList(Of IServerConnection) Implements IRpcServer.Connections
        Get
            Return Me._server.Connections
        End Get
    End Property

#End Region

#Region "Methods - Public"

    Public Sub Start() Implements IStartShutdown.Start
        AddHandler Me._server.NewDataReceived, AddressOf NewDataReceived
        Me._server.Start()
        Me._IsStarted = True
    End Sub

    Public Sub Shutdown() Implements IStartShutdown.Shutdown
        RemoveHandler Me._server.NewDataReceived, AddressOf NewDataReceived
        ' The handler is removed and the flag cleared before the transport shuts down, so no new
        ' frames are processed while it stops.
        Me._IsStarted = False
        Me._server.Shutdown()
    End Sub

    Public Sub SendEvent(ByRef rpcContext As RpcContext, Optional connections As IEnumerable(Of IServerConnection) = Nothing) Implements IRpcServer.SendEvent
        ' Passing Nothing means the event goes to every current connection.
        connections = If(connections Is Nothing, Me.Connections, connections)

        ' The router can narrow the list of targets; if it returns none, nothing is encoded or
        ' sent.
        connections = _messageRouter.RouteOutgoing(MessageType.Event_ServerToClient, rpcContext, connections)

        If (connections.Any) Then
            ' The event is encoded once, and the same bytes go to every target connection.
            Dim eventPayload As Byte() = Me._payloadFormatterService.FormatPayload(Me._eventPayloadFormat, rpcContext)
            Dim transID As Long = Interlocked.Increment(Me._eventTransactionID)
            Dim eventFrame As New ProtocolFrame(MessageType.Event_ServerToClient, Me._eventPayloadFormat, transID, eventPayload)
            Dim eventEncoded As Byte() = Me._protocol.EncodeFrame(eventFrame)
            For Each connection In connections
                connection.Send(eventEncoded)
            Next
        End If
    End Sub

#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' Exceptions from decoding or formatting are caught and dropped here, so a bad frame gets no
    ''' reply.
    ''' </summary>
    Private Async Sub NewDataReceived(connection As IServerConnection, newSentenceBytes() As Byte)
        Try
            Await Task.Run(Sub() Me.ProcessReceivedData(connection, newSentenceBytes))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ProcessReceivedData(connection As IServerConnection, newDataBytes() As Byte)
        Dim pFrame As ProtocolFrame = Me._protocol.DecodeFrame(newDataBytes)
        Dim rpcContext As RpcContext = Me._payloadFormatterService.UnformatPayload(pFrame.PayloadFormat, pFrame.Payload)

        Dim msgResponse As RouteResponse = RouteResponse.None
        ' If the router throws, the exception is wrapped as the response, so the client still gets
        ' a reply.
        Try
            msgResponse = Me._messageRouter.RouteIncoming(pFrame.MessageType, rpcContext, connection)
        Catch ex As Exception
            msgResponse = New RouteResponse(ex)
        End Try

        If (msgResponse.HasResponse) Then
            Me.SendResponse(pFrame, rpcContext, msgResponse.Response, connection)
        End If

    End Sub

    Private Sub SendResponse(ByRef requestFrame As ProtocolFrame, ByRef requestRpcContext As RpcContext, response As Object, connection As IServerConnection)
        ' The response is wrapped as the single parameter, which the client reads back as
        ' Parameters(0).
        Dim responseContext As New RpcContext(requestRpcContext.MethodName, {response})
        Dim eventPayload As Byte() = Me._payloadFormatterService.FormatPayload(requestFrame.PayloadFormat, responseContext)
        ' Reusing the request's TransactionID lets the client match this reply to its pending
        ' call.
        Dim eventFrame As New ProtocolFrame(MessageType.FunctionReply_ServerToClient, requestFrame.PayloadFormat, requestFrame.TransactionID, eventPayload)
        Dim eventEncoded As Byte() = Me._protocol.EncodeFrame(eventFrame)
        connection.Send(eventEncoded)
    End Sub

#End Region

End Class
