' Sends remote method calls to a server and returns their results as tasks. SendAsync gives each
' call a transaction ID, stores a pending entry keyed by that ID, then encodes and sends the
' frame. When a reply frame arrives, ProcessReceivedData finds the entry by the same ID and
' completes the caller's task with the first returned parameter. Replies are only handled after
' ConnectAsync attaches the receive handler, and no longer after DisconnectAsync removes it.
Imports System.Collections.Concurrent
Imports System.Threading

Public Class RpcClient
    Implements IRpcClient

#Region "Fields - Private"

    Private _client As ICommsClient
    Private _protocol As IProtocol
    Private _payloadFormatterService As IPayloadFormatterService
    Private _payloadFormat As PayloadFormat = PayloadFormat.UnEncrypted
    ''' <summary>
    ''' Filled by SendAsync and emptied either when a reply arrives or when the call is cancelled,
    ''' so one entry exists per call still waiting.
    ''' </summary>
    Private _pendingTransactions As New ConcurrentDictionary(Of Long, RCPClientTransaction)
    ''' <summary>
    ''' Only changed through Interlocked.Increment, so concurrent calls get distinct IDs; the first
    ''' call gets 1.
    ''' </summary>
    Private _transactionID As Long

#End Region

#Region "Classes - Private"

    ''' <summary>
    ''' Holds a callback that captures the caller's TaskCompletionSource, so the receive path can
    ''' complete a task without knowing its T.
    ''' </summary>
    Private Structure RCPClientTransaction
        Public ReadOnly TransactionID As Long
        Public ReadOnly SentTime As DateTime
        Private ReadOnly _setComplete As Action(Of Object)
        Public Sub New(transactionID As Long, sentTime As DateTime, setComplete As Action(Of Object))
            Me.TransactionID = transactionID
            Me.SentTime = sentTime
            Me._setComplete = setComplete
        End Sub
        Public Sub SetComplete(value As Object)
            Me._setComplete.Invoke(value)
        End Sub
    End Structure

#End Region


#Region "New"

    Sub New(client As ICommsClient, protocol As IProtocol, payloadFormatterService As IPayloadFormatterService)
        If (client Is Nothing) Then Throw New ArgumentNullException(NameOf(client))
        If (protocol Is Nothing) Then Throw New ArgumentNullException(NameOf(protocol))
        If (payloadFormatterService Is Nothing) Then Throw New ArgumentNullException(NameOf(payloadFormatterService))
        Me._client = client
        Me._protocol = protocol
        Me._payloadFormatterService = payloadFormatterService
        ' The client is given the protocol's ParseBuffer as its SentenceSearch delegate, so the
        ' protocol decides how incoming bytes are split.
        Me._client.SentenceSearch = AddressOf Me._protocol.ParseBuffer
    End Sub

#End Region

#Region "Methods - Public"

    Public Function ConnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task Implements IRpcClient.ConnectAsync
        ' Any replies that arrive before this handler is attached are not processed.
        AddHandler Me._client.NewDataReceived, AddressOf NewDataReceived
        Me._client.Start()
        Return Task.CompletedTask
    End Function

    Public Function DisconnectAsync(Optional cancelToken As Threading.CancellationToken = Nothing) As Task Implements IRpcClient.DisconnectAsync
        RemoveHandler Me._client.NewDataReceived, AddressOf NewDataReceived
        Me._client.Shutdown()
        Return Task.CompletedTask
    End Function

    Public Function InvokeAsync(methodName As String, parameters() As Object, Optional cancelToken As Threading.CancellationToken = Nothing) As Task Implements IRpcClient.InvokeAsync
        ' This overload completes its task with the reply value as Object, but the returned Task
        ' exposes no value.
        Return Me.SendAsync(Of Object)(methodName, parameters, cancelToken, -1)
    End Function

    Public Function InvokeAsync(Of T)(methodName As String, parameters() As Object, Optional cancelToken As Threading.CancellationToken = Nothing) As Task(Of T) Implements IRpcClient.InvokeAsync
        Return Me.SendAsync(Of T)(methodName, parameters, cancelToken, -1)
    End Function

#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' Any exception from decoding or processing is caught and dropped here, so a bad frame never
    ''' reaches the caller.
    ''' </summary>
    Private Async Sub NewDataReceived(data() As Byte)
        Try
            Await Task.Run(Sub() Me.ProcessReceivedData(data))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ProcessReceivedData(newDataBytes() As Byte)
        Dim pFrame As ProtocolFrame = Me._protocol.DecodeFrame(newDataBytes)
        Dim rpcContext As RpcContext = Me._payloadFormatterService.UnformatPayload(pFrame.PayloadFormat, pFrame.Payload)
        ' Only reply frames complete calls; other message types are decoded and then ignored.
        If (pFrame.MessageType = MessageType.FunctionReply_ServerToClient) Then
            Dim ptran As New RCPClientTransaction
            ' Because TryRemove succeeds only once per ID, each call is completed at most once,
            ' and replies for unknown or cancelled IDs are ignored. For example, reply parameters
            ' {42} complete the task with 42, and an empty or missing list completes it with
            ' Nothing.
            If Me._pendingTransactions.TryRemove(pFrame.TransactionID, ptran) Then ptran.SetComplete(If(rpcContext.Parameters Is Nothing OrElse rpcContext.Parameters.Length = 0, Nothing, rpcContext.Parameters(0)))

        End If
    End Sub

#End Region

#Region "Methods - Private [Sending]"

    Private Async Function SendAsync(Of T)(methodName As String, parameters() As Object, cancelToken As Threading.CancellationToken, timeout As Integer) As Task(Of T)
        ' If the counter holds 7, this call takes ID 8.
        Dim transactID As Long = Interlocked.Increment(Me._transactionID)
        Dim tcs As New TaskCompletionSource(Of T)
        Dim tran As New RCPClientTransaction(transactID, DateTime.Now, Sub(value) tcs.TrySetResult(DirectCast(value, T)))
        Await Task.Run(Sub()
                           Dim context As New RpcContext(methodName, parameters)
                           Dim payload As Byte() = Me._payloadFormatterService.FormatPayload(Me._payloadFormat, context)
                           Dim pFrame As New ProtocolFrame(MessageType.FunctionCall_ClientToServer, Me._payloadFormat, transactID, payload)
                           Dim encodeFrame As Byte() = Me._protocol.EncodeFrame(pFrame)
                           ' The entry is stored before the send, so a reply that arrives quickly
                           ' still finds it.
                           Me._pendingTransactions.AddOrUpdate(transactID, tran, Function(id, existing) tran)
                           Me._client.Send(encodeFrame)
                       End Sub, cancelToken)
        ' If the token is cancelled, the pending entry is dropped and the task is cancelled; a
        ' reply that arrives later finds no entry.
        Using registration = cancelToken.Register(Sub()
                                                      Me._pendingTransactions.TryRemove(transactID, Nothing)
                                                      tcs.TrySetCanceled()
                                                  End Sub)
            Return Await tcs.Task
        End Using
    End Function

#End Region


End Class
