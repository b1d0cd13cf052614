Imports System.Net
Imports System.Net.Sockets
Public Class TCPClientSettings
	Public Property RemoteHost As String
	Public Property RemotePort As Integer
	Public Property ConnectSynchronously As Boolean
	Public Property ProxyServer As ProxyServerSettings
End Class
''' <summary>
''' Owns one socket at a time. Received bytes are either raised whole, or collected in UnusedBuffer
''' and split into messages by ActiveCustomSentenceSearch.
''' </summary>
Public Class TCPMiniClient
	Implements IConnection

	Public Event StatusChanged As IConnection.StatusChangedEventHandler Implements IConnection.StatusChanged
	Public Event NewDataReceived As IConnection.NewDataReceivedEventHandler Implements IConnection.NewDataReceived
	Public Event RawDataReceived As IConnection.RawDataReceivedEventHandler Implements IConnection.RawDataReceived

	Public Property ActiveCustomSentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData) Implements IConnection.ActiveCustomSentenceSearch
	Public Property MessageDelimiters As ComDelimiters Implements IConnection.MessageDelimiters
	
	Private _Status As ConnectionStatus = ConnectionStatus.NotStarted
	''' <summary>
	''' Every assignment raises StatusChanged, even when the value is unchanged.
	''' </summary>
	Public Property Status As ConnectionStatus
		Get
			Return _Status
		End Get
		Private Set(value As ConnectionStatus)
			_Status = value
			RaiseEvent StatusChanged(Me, _Status)
		End Set
	End Property

	'Communication Properties
	''' <summary>
	''' Host name / IP Address of the remote device to connect to
	''' </summary>
	Public Property RemoteHost As String
	''' <summary>
	''' Remote IP port number of the remote device
	''' </summary>
	Public Property RemotePort As Integer
	''' <summary>
	''' When set, Start connects to this SOCKS5 proxy and has it open the connection to RemoteHost.
	''' </summary>
	Public Property ProxyServer As ProxyServerSettings
	''' <summary>
	''' Active connection socket. We will set it to nothing if the socket is disconnected to indicate to the rest of the
	''' application if the socket needs to be recreated.
	''' </summary>
	Private ActiveSocket As Socket = Nothing
	''' <summary>
	''' Fixed length buffer that we will write to when doing asynchronous tcp/ip
	''' </summary>
	''' <remarks>We want a fixed length buffer that we manually dimension every time to ensure there are no alignment issues from previous IO operations.</remarks>
	Private ReceiveBuffer(8192) As Byte
	Private Property UnusedBuffer As New List(Of Byte)
	Private Property IsShutdown As Boolean = True

	Public ReadOnly Property IPAddress As String Implements IConnection.IPAddress
		Get
			Try
				If ActiveSocket IsNot Nothing Then
					If ActiveSocket.RemoteEndPoint IsNot Nothing Then
						Dim EndPoint = TryCast(ActiveSocket.RemoteEndPoint, IPEndPoint)
						If EndPoint IsNot Nothing Then Return EndPoint.Address.ToString
					End If
				End If
			Catch : End Try
			Return ""
		End Get
	End Property

	Private _RemoteEndPoint As IPEndPoint = Nothing
	''' <summary>
	''' The DNS lookup runs once and is cached until Shutdown clears it, so changing RemoteHost or
	''' RemotePort in between has no effect. Only the first IPv4 address is used, which matches the
	''' InterNetwork socket created in Start.
	''' </summary>
	Private ReadOnly Property RemoteEndPoint As IPEndPoint
		Get
			If _RemoteEndPoint Is Nothing Then
				Dim AllAddresses As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(RemoteHost)
				Dim IPV4Address = AllAddresses.FirstOrDefault(Function(i) i.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork)
				_RemoteEndPoint = New IPEndPoint(IPV4Address, RemotePort)
			End If
			Return _RemoteEndPoint
		End Get
	End Property

	Public Sub Start() Implements IConnection.Start
		IsShutdown = False
		' Setting delimiters replaces any custom search with the marker parser on every Start.
		If MessageDelimiters IsNot Nothing Then ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence

		' A port of 0 counts as unset, and the check runs before any socket is created.
		If String.IsNullOrEmpty(RemoteHost) OrElse RemotePort = 0 Then Throw New Exception("You can not start the TCP Client without first setting a valid remote host and remote port.")
		Dim ConnectedSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
		' Connect blocks until it succeeds or throws. On failure no status is raised and
		' ActiveSocket is left as it was.
		If ProxyServer Is Nothing Then
			Try
				ConnectedSocket.Connect(RemoteEndPoint)
			Catch
				ConnectedSocket.Close()
				Throw
			End Try
		Else
			Try
				ConnectedSocket.Connect(ProxyEndPoint)
				NegotiateSOCKS5Proxy(ConnectedSocket)
			Catch
				ConnectedSocket.Close()
				Throw
			End Try
		End If
		Dim PreviousSocket As Socket = ActiveSocket
		ActiveSocket = ConnectedSocket
		If PreviousSocket IsNot Nothing Then PreviousSocket.Close()
		' The status is raised after ActiveSocket is assigned, so a StatusChanged handler that
		' calls Send here reaches the new socket.
		Status = ConnectionStatus.Connected
		' The socket is passed as state so the callback ends the receive on the socket it began
		' on.
		ConnectedSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, ConnectedSocket)
	End Sub

	Public Sub Shutdown() Implements IConnection.Shutdown
		IsShutdown = True
		' With no pause and no error signal, Shutdown returns at once and raises only Closed.
		ShutdownBadSocket(ActiveSocket, 0, False)
		Status = ConnectionStatus.Closed
		' Forces a fresh DNS lookup on the next Start.
		_RemoteEndPoint = Nothing
		_ProxyEndPoint = Nothing
	End Sub

	Public Sub Send(BytesToSend() As Byte) Implements IConnection.Send
		' Sends are dropped without error while shut down or while no socket is held.
		If IsShutdown Then Exit Sub
		If ActiveSocket Is Nothing Then Exit Sub
		Try
			If BytesToSend.Length = 0 Then Exit Sub
			ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, ActiveSocket)
		Catch ex As Exception
			' A failed BeginSend closes the socket and blocks the caller for 5 seconds.
			ShutdownBadSocket(ActiveSocket, 5000)
		End Try
	End Sub

#Region "Data I/O Handling"
	''' <summary>
	''' Called when end of asynchronous receive data is ready
	''' </summary>
	Private Sub ReceiveCallback(ar As IAsyncResult)
		' Checked first so a receive that completes after Shutdown neither signals an error nor
		' re-arms.
		If IsShutdown Then Exit Sub
		Dim TargetSocket As Socket = Nothing
		Try
			TargetSocket = ar.AsyncState
			If ActiveSocket IsNot Nothing AndAlso TargetSocket IsNot ActiveSocket Then Exit Sub
			Dim NumOfBytesRead As Integer = TargetSocket.EndReceive(ar)
			' Zero bytes read means the remote side closed the connection.
			If NumOfBytesRead = 0 Then
				'Bad socket
				ShutdownBadSocket(TargetSocket, 5000)
				Exit Sub
			End If
			' Only the bytes read are copied out, because ReceiveBuffer is reused by the next
			' receive. For example, 12 bytes read gives NewBytes(0 To 11).
			Dim NewBytes(NumOfBytesRead - 1) As Byte
			Array.Copy(ReceiveBuffer, 0, NewBytes, 0, NumOfBytesRead)
			' Messages are raised before the raw chunk, so NewDataReceived handlers run ahead of
			' RawDataReceived for the same bytes.
			ProcessNewData(NewBytes)

			RaiseEvent RawDataReceived(Me, NewBytes)

			' The next read is only issued after all handlers return, so slow handlers delay
			' reception.
			If IsShutdown OrElse TargetSocket IsNot ActiveSocket Then Exit Sub
			TargetSocket.BeginReceive(ReceiveBuffer, 0, 1024, SocketFlags.None, AddressOf ReceiveCallback, TargetSocket)
		Catch ex As Exception
			ShutdownBadSocket(TargetSocket, 5000)
		End Try
	End Sub

	''' <summary>
	''' Called when end of asynchronous send data is complete
	''' </summary>
	Private Sub SendCallback(ar As IAsyncResult)
		If IsShutdown Then Exit Sub
		Dim TargetSocket As Socket = Nothing
		Try
			TargetSocket = ar.AsyncState
			Dim length As Integer = TargetSocket.EndSend(ar)
			If length = 0 Then
				'Bad socket
				ShutdownBadSocket(TargetSocket, 5000)
			End If
		Catch ex As Exception
			If ActiveSocket IsNot Nothing AndAlso TargetSocket IsNot ActiveSocket Then Exit Sub
			ShutdownBadSocket(TargetSocket, 5000, True)
		End Try
	End Sub
#End Region

#Region "Partial Message Queue Handler"
	''' <summary>
	''' If we have any bytes saved up from the prior read
	''' </summary>
	Private Function ParseSimpleSentence(LocalBuffer As List(Of Byte)) As BufferSearchReturnData
		Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
	End Function
#End Region

#Region "SOCKS5 Proxy"
	Private _ProxyEndPoint As IPEndPoint = Nothing
	Private ReadOnly Property ProxyEndPoint As IPEndPoint
		Get
			If _ProxyEndPoint Is Nothing Then
				Dim AllAddresses As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(ProxyServer.ProxyHost)
				Dim IPV4Address = AllAddresses.FirstOrDefault(Function(i) i.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork)
				_ProxyEndPoint = New IPEndPoint(IPV4Address, ProxyServer.ProxyPort)
			End If
			Return _ProxyEndPoint
		End Get
	End Property

	''' <summary>
	''' Runs the SOCKS5 handshake (RFC 1928, user/password per RFC 1929) on a socket connected to
	''' the proxy, asking it to connect to RemoteEndPoint. Throws when the proxy refuses or does not
	''' answer within 10 seconds.
	''' </summary>
	Private Sub NegotiateSOCKS5Proxy(ProxySocket As Socket)
		If ProxyServer.ServerType <> ProxyServerType.SOCKS5 Then Throw New NotSupportedException("Only SOCKS5 proxies are supported.")
		ProxySocket.ReceiveTimeout = 10000

		' Version 5; no authentication is always offered, user/password only when both are given.
		Dim UseLogin As Boolean = Not String.IsNullOrEmpty(ProxyServer.UserID) AndAlso Not String.IsNullOrEmpty(ProxyServer.Password)
		ProxySocket.Send(If(UseLogin, New Byte() {&H5, &H2, &H0, &H2}, New Byte() {&H5, &H1, &H0}))
		Dim MethodReply = ReceiveExactly(ProxySocket, 2)
		If MethodReply(0) <> &H5 Then Throw New Exception("Proxy response error.")
		If MethodReply(1) = &HFF Then Throw New Exception("No supported proxy authentication methods offered.")
		If MethodReply(1) = &H2 Then
			Dim Login As New List(Of Byte) From {&H1}
			Login.Add(CByte(ProxyServer.UserID.Length))
			Login.AddRange(Text.Encoding.ASCII.GetBytes(ProxyServer.UserID))
			Login.Add(CByte(ProxyServer.Password.Length))
			Login.AddRange(Text.Encoding.ASCII.GetBytes(ProxyServer.Password))
			ProxySocket.Send(Login.ToArray())
			If ReceiveExactly(ProxySocket, 2)(1) <> &H0 Then Throw New Exception("Proxy authentication failure.")
		ElseIf MethodReply(1) <> &H0 Then
			Throw New Exception("Proxy response error.")
		End If

		' CONNECT to the resolved IPv4 address; the port goes in network byte order.
		Dim ConnectRequest As New List(Of Byte) From {&H5, &H1, &H0, &H1}
		ConnectRequest.AddRange(RemoteEndPoint.Address.GetAddressBytes())
		ConnectRequest.Add(CByte(RemoteEndPoint.Port >> 8))
		ConnectRequest.Add(CByte(RemoteEndPoint.Port And &HFF))
		ProxySocket.Send(ConnectRequest.ToArray())
		Dim ConnectReply = ReceiveExactly(ProxySocket, 4)
		If ConnectReply(1) <> &H0 Then Throw New Exception("SOCKS ERROR. CODE: " & ConnectReply(1).ToString())
		' The reply ends with the proxy's bound address (by address type) and port, which are skipped.
		Select Case ConnectReply(3)
			Case &H1 : ReceiveExactly(ProxySocket, 4 + 2)
			Case &H4 : ReceiveExactly(ProxySocket, 16 + 2)
			Case Else : ReceiveExactly(ProxySocket, ReceiveExactly(ProxySocket, 1)(0) + 2)
		End Select
		ProxySocket.ReceiveTimeout = 0
	End Sub

	Private Function ReceiveExactly(ProxySocket As Socket, Count As Integer) As Byte()
		Dim Buffer(Count - 1) As Byte
		Dim Received As Integer = 0
		While Received < Count
			Dim Read = ProxySocket.Receive(Buffer, Received, Count - Received, SocketFlags.None)
			If Read = 0 Then Throw New Exception("No reponse from proxy server.")
			Received += Read
		End While
		Return Buffer
	End Function
#End Region

#Region "Helper Methods"

	''' <summary>
	''' Close the passed socket by calling its Shutdown method and wait for a passed pause period. We use this method to dispose of sockets that are no longer connected.
	''' </summary>
	''' <param name="BadSocket">Active socket that needs to be dismissed.</param>
	''' <param name="PausePeriod">Pause execution for a passed amount of milliseconds to allow other threads to finish their operations on the passed socket.</param>
	Private Sub ShutdownBadSocket(ByVal BadSocket As Socket, Optional ByVal PausePeriod As Integer = 5000, Optional SignalError As Boolean = True)
		If SignalError Then Status = ConnectionStatus.OnError
		ActiveSocket = Nothing
		If BadSocket IsNot Nothing Then
			' Shutdown is only called on a connected socket; Close runs either way.
			If BadSocket.Connected Then BadSocket.Shutdown(SocketShutdown.Both)
			BadSocket.Close()
			BadSocket.Dispose()
		End If
		Threading.Thread.Sleep(PausePeriod)
	End Sub

	''' <summary>
	''' Without a search function each chunk is raised as is. With one, chunks pile up in
	''' UnusedBuffer across reads until a search returns messages.
	''' </summary>
	Private Sub ProcessNewData(NewBytes As Byte())
		If ActiveCustomSentenceSearch IsNot Nothing Then
			UnusedBuffer.AddRange(NewBytes)
			'Search our unused buffer to see if we have any complete messages 
			'If our buffer contains our custom End string then we will process the contents of our buffer, otherwise we want to save it for the next round of data.
			If MessageDelimiters IsNot Nothing Then
				Dim EndFound As Boolean = False
				Dim CheckByte As Integer = 0
				' This is a cheap gate before the full search: it matches only the last one or two
				' end-marker bytes, and only within this chunk. A final byte at index 0 is
				' accepted without its predecessor, which lies in an earlier chunk. EndBytes must
				' hold at least one byte.
				For CheckByte = NewBytes.Length - 1 To 0 Step -1
					If NewBytes(CheckByte) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
						If CheckByte >= 1 AndAlso MessageDelimiters.EndBytes.Length >= 2 Then
							If NewBytes(CheckByte - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then
								EndFound = True

							End If
						Else
							EndFound = True
						End If
					End If
				Next
				If EndFound Then
					' When no gate byte is found, or the search returns Nothing, the bytes stay in
					' UnusedBuffer for the next read.
					Dim Result = ActiveCustomSentenceSearch(UnusedBuffer)
					If Result IsNot Nothing Then
						For Each CompleteMessage In Result.FoundStrings
							RaiseEvent NewDataReceived(Me, CompleteMessage)
						Next
						UnusedBuffer = Result.RemainingBuffer
						Exit Sub
					End If
				End If
			Else
				' A custom search set without delimiters runs on every chunk.
				Dim Result = ActiveCustomSentenceSearch(UnusedBuffer)
				If Result IsNot Nothing Then
					For Each CompleteMessage In Result.FoundStrings
						RaiseEvent NewDataReceived(Me, CompleteMessage)
					Next
					UnusedBuffer = Result.RemainingBuffer
					Exit Sub
				End If
			End If
		Else
			RaiseEvent NewDataReceived(Me, NewBytes)
		End If
	End Sub
#End Region

End Class
