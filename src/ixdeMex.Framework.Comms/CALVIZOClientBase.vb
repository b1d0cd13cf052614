Imports System.Reflection
Imports System.Threading

''' <summary>
''' Client side of the CALVIZO protocol that CALVIZOServerBase speaks. Calls go out as
''' FunctionCall frames and wait for the reply with the same transaction ID; Event frames from
''' the server are raised on the derived class's event of the same name.
''' </summary>
''' <remarks>
''' Status starts as NotStarted, is Connecting while the socket opens, Connected once it is open,
''' OnError when the connection fails or drops, and Closed after Disconnect.
''' </remarks>
Public Class CALVIZOClientBase
	Public Event StatusChanged(ByVal sender As CALVIZOClientBase)
	Public Event TransactionCountChanged(ByVal sender As CALVIZOClientBase)

	Private _TransactionCount As Long
	Public Property TransactionCount As Long
		Get
			Return _TransactionCount
		End Get
		Private Set(ByVal value As Long)
			_TransactionCount = value
			RaiseEvent TransactionCountChanged(Me)
		End Set
	End Property
	Public Property BytesSent As Long
	Public Property BytesReceived As Long
	Public Overridable Property DefaultRPCTimeout As Integer = 30000

	Private _Status As ConnectionStatus = ConnectionStatus.NotStarted
	Public ReadOnly Property Status As ConnectionStatus
		Get
			Return _Status
		End Get
	End Property

	Private WithEvents _ClientConnection As TCPMiniClient
	Private ReadOnly _PendingRemoteFunctionCalls As New List(Of RPCInfo)
	Private _LastTransactionID As Long = 0
	Private ReadOnly _PayloadFormatterFactory As IPayloadFormatterFactory = New DefaultPayloadFormatterFactory
	Private _PayloadMode As PayloadFormat
	Private _PayloadFormatter As IPayloadFormatter
	Private _PayloadTypes As IPayloadTypes
	Private _PayloadSerializer As IPayloadSerializer
	Private _KeepAliveActive As Boolean = False
	Private WithEvents _KeepAliveTimer As New Timers.Timer(5000)

	Public Sub New()
	End Sub

	''' <summary>
	''' Opens the connection. With ConnectSynchronously it returns once connected, or sets OnError
	''' and throws; otherwise it returns at once and connects on a pool thread. payloadTypes names
	''' every type sent or received; keepAlive pings the server every 5 seconds while connected.
	''' </summary>
	Public Sub Connect(ByVal connectionSettings As TCPClientSettings, ByVal payloadTypes As IPayloadTypes, ByVal payloadFormat As PayloadFormat, ByVal keepAlive As Boolean)
		If connectionSettings Is Nothing Then Throw New ArgumentNullException(NameOf(connectionSettings))
		If payloadTypes Is Nothing Then Throw New ArgumentNullException(NameOf(payloadTypes))

		' Created first, so an unsupported format throws before a socket is opened.
		_PayloadFormatter = _PayloadFormatterFactory.Create(payloadFormat)
		_PayloadMode = payloadFormat
		_PayloadTypes = payloadTypes
		_PayloadSerializer = New XMLPayloadSerializer(payloadTypes)
		_KeepAliveActive = keepAlive

		Dim oldConnection = _ClientConnection
		Dim newConnection As New TCPMiniClient With {
			.RemoteHost = connectionSettings.RemoteHost,
			.RemotePort = connectionSettings.RemotePort,
			.ProxyServer = connectionSettings.ProxyServer,
			.ActiveCustomSentenceSearch = AddressOf CALVIZOPacket.ParseBuffer
		}
		_ClientConnection = newConnection
		If oldConnection IsNot Nothing Then oldConnection.Shutdown()

		SetStatus(ConnectionStatus.Connecting)
		If connectionSettings.ConnectSynchronously Then
			StartConnection(newConnection)
		Else
			ThreadPool.QueueUserWorkItem(Sub(state)
											 Try
												 StartConnection(newConnection)
											 Catch ex As Exception
											 End Try
										 End Sub)
		End If
	End Sub

	''' <summary>
	''' Connected is set here, after Start has returned, because TCPMiniClient raises its own
	''' Connected before its socket can send.
	''' </summary>
	Private Sub StartConnection(ByVal connection As TCPMiniClient)
		Try
			connection.Start()
		Catch ex As Exception
			If connection Is _ClientConnection Then SetStatus(ConnectionStatus.OnError)
			Throw
		End Try
		If connection Is _ClientConnection AndAlso connection.Status = ConnectionStatus.Connected Then
			SetStatus(ConnectionStatus.Connected)
			If _KeepAliveActive Then _KeepAliveTimer.Start()
		End If
	End Sub

	Public Sub Disconnect()
		Dim connection = _ClientConnection
		_ClientConnection = Nothing
		_KeepAliveTimer.Stop()
		If connection IsNot Nothing Then connection.Shutdown()
		SetStatus(ConnectionStatus.Closed)
		CancelPendingCalls()
	End Sub

	Private Sub SetStatus(ByVal newStatus As ConnectionStatus)
		If _Status = newStatus Then Exit Sub
		_Status = newStatus
		RaiseEvent StatusChanged(Me)
	End Sub

	''' <summary>
	''' Calls the server method ParentName and returns its reply cast to T. A CALVIZOCustomTimeout
	''' among the parameters is taken out and sets this call's timeout in milliseconds.
	''' </summary>
	''' <exception cref="CALVIZOGeneralException">Not connected, or the connection dropped during the call.</exception>
	''' <exception cref="CALVIZOTimeoutException">No reply within the timeout.</exception>
	''' <exception cref="CALVIZODataException">The reply carried no value.</exception>
	''' <exception cref="CALVIZOConfigurationException">The server could not run the call.</exception>
	Protected Function CallRemoteFuntion(Of T)(ByVal ParentName As String, ByVal ParamArray Params() As Object) As T
		Dim connection = _ClientConnection
		If connection Is Nothing OrElse Status <> ConnectionStatus.Connected Then
			Throw New CALVIZOGeneralException("You do not have a valid connection to the server. Please try again later.")
		End If

		Dim CallTimeout As Integer = DefaultRPCTimeout
		If Params IsNot Nothing Then
			Dim CustomTimeout = Params.OfType(Of CALVIZOCustomTimeout).LastOrDefault()
			If CustomTimeout IsNot Nothing Then
				CallTimeout = CustomTimeout.CustomTimeout
				Params = Params.Where(Function(x) Not TypeOf x Is CALVIZOCustomTimeout).ToArray()
			End If
		End If

		Dim TransactionID As Long = Interlocked.Increment(_LastTransactionID)
		Dim PayloadBytes = _PayloadFormatter.FormatPayload(_PayloadTypes, _PayloadSerializer, New RpcContext(ParentName, Params))
		Dim FunctionCall = (New CALVIZOPacket(MessageType.FunctionCall_ClientToServer, _PayloadMode, TransactionID) With {.PayloadBytes = PayloadBytes}).ToBytes()

		Dim NewInfo As New RPCInfo(ParentName, TransactionID)
		Dim ResetEvent = NewInfo.ResetEvent
		SyncLock _PendingRemoteFunctionCalls
			_PendingRemoteFunctionCalls.Add(NewInfo)
		End SyncLock
		Try
			' Checked again once the call is registered, so a drop in between is not waited out.
			If Status <> ConnectionStatus.Connected Then
				Throw New CALVIZOGeneralException("You do not have a valid connection to the server. Please try again later.")
			End If
			TransactionCount += 1
			BytesSent += FunctionCall.Length
			connection.Send(FunctionCall)
			If ResetEvent.WaitOne(CallTimeout) = False Then
				Throw New CALVIZOTimeoutException("The remote server failed to reply to a call of function " & ParentName & " with transaction ID '" & TransactionID.ToString & "'")
			End If
		Finally
			SyncLock _PendingRemoteFunctionCalls
				_PendingRemoteFunctionCalls.Remove(NewInfo)
			End SyncLock
		End Try

		If NewInfo.RPCException IsNot Nothing Then Throw NewInfo.RPCException
		If NewInfo.StateObject Is Nothing Then
			Throw New CALVIZODataException("The remote server responded to the RPC, but no data was returned. The calling function was " & ParentName & " with transaction ID '" & TransactionID.ToString & "'")
		End If
		If TypeOf NewInfo.StateObject Is CALVIZOException Then
			Throw New CALVIZOConfigurationException(DirectCast(NewInfo.StateObject, CALVIZOException).Message)
		End If
		Return DirectCast(NewInfo.StateObject, T)
	End Function

	''' <summary>
	''' Calls a server method that answers with a CALVIZOResponseObject(Of T) and returns its
	''' Response; an exception the server put in Ex is thrown here.
	''' </summary>
	Protected Overridable Function GetResponse(Of T)(ByVal funcName As String, ByVal ParamArray params() As Object) As T
		Dim FunctionResponse As CALVIZOResponseObject(Of T) = CallRemoteFuntion(Of CALVIZOResponseObject(Of T))(funcName, params)
		If FunctionResponse.Ex IsNot Nothing Then Throw FunctionResponse.Ex.ToException()
		Return FunctionResponse.Response
	End Function

	''' <summary>
	''' Keeps the connection alive; also a cheap check that the server answers.
	''' </summary>
	Public Function Ping() As CALVIZOResponseObject(Of Object)
		Return CallRemoteFuntion(Of CALVIZOResponseObject(Of Object))("Ping", New CALVIZOCustomTimeout(10000))
	End Function

	''' <summary>
	''' Every waiting call fails, because the replies of a broken connection never come.
	''' </summary>
	Protected Sub CancelPendingCalls()
		SyncLock _PendingRemoteFunctionCalls
			For Each PendingCall As RPCInfo In _PendingRemoteFunctionCalls
				PendingCall.RPCException = New CALVIZOGeneralException("A remote procedure call was cancelled because of an unknown communications error.")
				PendingCall.ResetEvent.Set()
			Next
		End SyncLock
	End Sub

	Private Sub ClientConnectionStatusChanged(ByVal Sender As IConnection, ByVal NewStatus As ConnectionStatus) Handles _ClientConnection.StatusChanged
		' Connected is set by StartConnection; Closed only comes from Disconnect or a replaced connection.
		If NewStatus = ConnectionStatus.OnError AndAlso Sender Is _ClientConnection Then
			_KeepAliveTimer.Stop()
			SetStatus(ConnectionStatus.OnError)
			CancelPendingCalls()
		End If
	End Sub

	Private Sub KeepAliveTimerElapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles _KeepAliveTimer.Elapsed
		Try
			Ping()
		Catch ex As Exception
		End Try
	End Sub

	Private Sub ClientConnectionDataReceived(ByVal Sender As IConnection, ByVal NewDataBytes() As Byte) Handles _ClientConnection.NewDataReceived
		Dim Packet As CALVIZOPacket = Nothing
		Try
			BytesReceived += NewDataBytes.Length
			Packet = CALVIZOPacket.FromBytes(NewDataBytes)
			Dim Formatter = _PayloadFormatterFactory.Create(Packet.PayloadFormat)
			Dim Context = Formatter.UnformatPayload(_PayloadTypes, _PayloadSerializer, Packet.PayloadBytes)

			If Packet.PacketType = MessageType.FunctionReply_ServerToClient Then
				CompleteCall(Context.MethodName, Packet.TransactionID, If(Context.Parameters Is Nothing OrElse Context.Parameters.Length = 0, Nothing, Context.Parameters(0)), Nothing)
			ElseIf Packet.PacketType = MessageType.Event_ServerToClient Then
				FireEvent(Context.MethodName, Context.Parameters)
			End If
		Catch ex As Exception
			' A reply that cannot be read fails its call instead of leaving it to time out.
			If Packet IsNot Nothing AndAlso Packet.PacketType = MessageType.FunctionReply_ServerToClient Then
				CompleteCall(Nothing, Packet.TransactionID, Nothing, ex)
			End If
		End Try
	End Sub

	Private Sub CompleteCall(ByVal FunctionName As String, ByVal TransactionID As Long, ByVal Result As Object, ByVal RPCException As Exception)
		SyncLock _PendingRemoteFunctionCalls
			For Each PendingCall As RPCInfo In _PendingRemoteFunctionCalls
				If PendingCall.TransactionID = TransactionID AndAlso (FunctionName Is Nothing OrElse PendingCall.FunctionName = FunctionName) Then
					PendingCall.StateObject = Result
					PendingCall.RPCException = RPCException
					PendingCall.ResetEvent.Set()
					Exit For
				End If
			Next
		End SyncLock
	End Sub

	''' <summary>
	''' Raises the event named by the server on a new thread, so a handler may call the server
	''' again. The event's field is found as VB's "&lt;name&gt;Event" or C#'s "&lt;name&gt;", in
	''' the runtime type or any base type.
	''' </summary>
	Private Sub FireEvent(ByVal EventName As String, ByVal Arguments As Object())
		Dim EventField = FindEventField(EventName)
		If EventField Is Nothing Then Exit Sub
		Dim Handlers = TryCast(EventField.GetValue(Me), MulticastDelegate)
		If Handlers Is Nothing Then Exit Sub

		Dim EventThread As New Thread(Sub()
										  For Each Handler In Handlers.GetInvocationList()
											  Try
												  Handler.DynamicInvoke(Arguments)
											  Catch ex As Exception
											  End Try
										  Next
									  End Sub) With {.Name = "CALVIZO Event Thread", .IsBackground = True}
		EventThread.Start()
	End Sub

	Private Function FindEventField(ByVal EventName As String) As FieldInfo
		Dim SearchType As Type = Me.GetType()
		While SearchType IsNot Nothing
			For Each FieldName In {EventName & "Event", EventName}
				Dim Field = SearchType.GetField(FieldName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
				If Field IsNot Nothing AndAlso GetType(MulticastDelegate).IsAssignableFrom(Field.FieldType) Then Return Field
			Next
			SearchType = SearchType.BaseType
		End While
		Return Nothing
	End Function

End Class
