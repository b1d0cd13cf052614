Imports System.Collections.Generic

Public MustInherit Class CALVIZOServerBase

	Public Event NewConnectionReceived (byval NewConnection as TCPMultiServerConnection)
	Public Event SendBandwidthUsageUpdated(byval Sender as CALVIZOServerBase, byval NewkBsRate as Double)

	Private _payloadMode as PayloadFormat
	Private _payloadTypes as IPayloadTypes
	Private _payloadFormatter as IPayloadFormatter
	Private _payloadSerializer as IPayloadSerializer


	Private ReadOnly _multiServer as new TCPMultiServer
	Private ReadOnly _payloadFormatterFactory as IPayloadFormatterFactory
	Private ReadOnly _messageRouter as ICGCFMessageRouter
	Private _IsStarted as Boolean


	''' <summary>
	''' With no arguments, formatters come from a caching wrapper around the default factory, and
	''' messages go to a CALVIZOReflectionMessageRouter given this server. Incoming bytes are split
	''' with CALVIZOPacket.ParseBuffer, the same search the client uses, so each NewDataReceived
	''' carries one whole packet.
	''' </summary>
	Public Sub New (Optional payloadFormatterFactory as IPayloadFormatterFactory = Nothing, Optional messageRouter as ICGCFMessageRouter = Nothing)
		_payloadFormatterFactory = If (payloadFormatterFactory, New CachingPayloadFormatterFactory (New DefaultPayloadFormatterFactory))
		_messageRouter = if (messageRouter, New CALVIZOReflectionMessageRouter (Me))
		_multiServer.DefaultCustomSentenceSearch = Addressof CALVIZOPacket.ParseBuffer
		AddHandler _multiServer.NewDataReceived, AddressOf NewDataReceived
		AddHandler _multiServer.ConnectionDropped, AddressOf ConnectionDropped
		AddHandler _multiServer.SendBandwidthUsageUpdated, AddressOf SendBandwidthUsageUpdatedHandler
	End Sub

	Public ReadOnly Property IsStarted as Boolean
		Get
			Return _IsStarted
		End Get
	End Property


	''' <summary>
	''' The payload types, serializer and formatter are all set before the listener opens, so the
	''' first message can be decoded. If the factory's Create throws, the port is never opened and
	''' IsStarted stays False.
	''' </summary>
	Protected Overridable Sub Start (byval ListenPort as Integer, byval payloadTypes as IPayloadTypes, Optional byval payloadMode as PayloadFormat = PayloadFormat.UnEncrypted)
		If (payloadTypes Is Nothing) Then
			Throw New ArgumentNullException ("payloadTypes")
		End If
		_payloadTypes = payloadTypes
		_payloadMode = payloadMode
		_payloadSerializer = New XMLPayloadSerializer(_payloadTypes)
		_payloadFormatter = _payloadFormatterFactory.Create(payloadMode)
		_multiServer.Start (ListenPort)
		_IsStarted = True
	End Sub


	Public Sub Shutdown
		' IsStarted is cleared before the listener is shut down.
		_IsStarted = False
		_multiServer.Shutdown
	End Sub		
	
	''' <summary>
	''' Empty by default; a derived server overrides it to react when a client's connection is lost.
	''' </summary>
	Protected Overridable Sub ConnectionDropped (Sender as TCPMultiServer, DroppedConnection as TCPMultiServerConnection)
	End Sub


	''' <summary>
	''' The reply reuses the request's payload format and transaction ID, so the client's
	''' CompleteCall finds the waiting call. Parsing and unformatting sit outside the Try, so an
	''' unreadable packet gets no reply; its exception ends in the empty Catch of NewDataReceived.
	''' </summary>
	Private Sub ProcessReceivedData (connection as TCPMultiServerConnection, newDataBytes as Byte())
		Dim newPacket = CALVIZOPacket.FromBytes (newDataBytes)
		Dim formatter = _payloadFormatterFactory.Create(newPacket.PayloadFormat)
		Dim deserializedPayload = formatter.UnformatPayload (_payloadTypes, _payloadSerializer, newPacket.PayloadBytes)
		Try

			Dim responseData = _messageRouter.Route (newPacket.PacketType, deserializedPayload.MethodName, deserializedPayload.Parameters, connection)
			' When the router returns Nothing, no reply frame is sent.
			If (responseData IsNot Nothing) Then
				Dim bytesToSend = formatter.FormatPayload (_payloadTypes, _payloadSerializer, new RpcContext(deserializedPayload.MethodName, New Object() {responseData}))
				Dim packetToSend = (New CALVIZOPacket (MessageType.FunctionReply_ServerToClient, newPacket.PayloadFormat, newPacket.TransactionID) With {.PayloadBytes = bytesToSend}).ToBytes()
				connection.Send(packetToSend)
			End If
		Catch ex as Exception
			' Only the message text of a router exception goes back. The client's
			' CallRemoteFuntion then throws it as a CALVIZOConfigurationException.
			Dim exceptionResponseObj = new CALVIZOException With {.Message = ex.Message}
			Dim bytesToSend = formatter.FormatPayload (_payloadTypes, _payloadSerializer, new RpcContext (deserializedPayload.MethodName, New Object() {exceptionResponseObj}))
			Dim packetToSend = (New CALVIZOPacket (MessageType.FunctionReply_ServerToClient, newPacket.PayloadFormat, newPacket.TransactionID) With {.PayloadBytes = bytesToSend}).ToBytes
			connection.Send (packetToSend)
		End Try
	End Sub


	''' <summary>
	''' The event bytes are built again for each connection. A failed send to one client is ignored,
	''' and the loop goes on to the rest.
	''' </summary>
	Protected Sub BroadcastEvent (eventName as String, ParamArray params() as Object)

		For each connection in GetActiveConnections ()
			try
				connection.Send (GenerateEventBytes (eventName, params))
			catch ex as Exception
			end try
		Next
	End Sub

	Protected Function GenerateEventBytes (eventName as String, ParamArray params() as Object) as Byte()
		Dim formatter = _payloadFormatterFactory.Create(_payloadMode)
		Dim formattedBytes = formatter.FormatPayload (_payloadTypes, _payloadSerializer, new RpcContext (eventName, params))
		' Events use the server's own payload mode and transaction ID 0. The client routes them by
		' packet type to FireEvent, not by ID.
		Dim eventPacket = New CALVIZOPacket (MessageType.Event_ServerToClient, _payloadMode, 0) With {.PayloadBytes = formattedBytes}
		Return eventPacket.ToBytes()
	End Function

	Protected Function GetActiveConnections () as List(Of TCPMultiServerConnection)
		' Takes a snapshot list of the connections whose socket exists and reports Connected.
		Return _multiServer.Connections.Where(function (x) x.ActiveSocket IsNot Nothing AndAlso x.ActiveSocket.Connected
		                                      ).ToList ()
	End Function

	Private Sub SendBandwidthUsageUpdatedHandler (sender as TCPMultiServer, NewBandwidth as Double)
		RaiseEvent SendBandwidthUsageUpdated (Me, NewBandwidth)
	End Sub
	
       ''' <summary>
       ''' Server side of the client's keep-alive, which calls the method name "Ping"; it returns an
       ''' empty response object.
       ''' </summary>
       Public Function Ping as CALVIZOResponseObject(Of Object)
           Try
               Dim returnObj as New CALVIZOResponseObject(Of Object)
               Return returnObj
           Catch ex as Exception
               Return New CALVIZOResponseObject(Of Object)(ex)
           End Try
       End Function

       ''' <summary>
       ''' Processing moves to a pool thread, and this Async Sub returns at its first Await. So
       ''' later packets may be handled while earlier ones are still running, and the client matches
       ''' replies by transaction ID. Exceptions are caught here because an Async Sub has no caller
       ''' to receive them.
       ''' </summary>
       Protected Async Sub NewDataReceived(ByVal connection As TCPMultiServerConnection, ByVal newSentenceBytes() As Byte)
		Try	
			Await Task.Run(Sub () ProcessReceivedData(connection,newSentenceBytes))
		Catch
		End Try		
	End Sub

End Class
