Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Listens on one port and owns a TCPMultiServerConnection for each accepted client. Each
''' connection splits its bytes with DefaultCustomSentenceSearch, and its messages are raised here
''' as NewDataReceived. A faulted connection is closed, removed and raised as ConnectionDropped.
''' </summary>
Public Class TCPMultiServer

	Public Event NewDataReceived(Connection As TCPMultiServerConnection, NewData As Byte())
	Public Event ConnectionDropped(Sender As TCPMultiServer, DroppedConnection As TCPMultiServerConnection)
	Public Event SendBandwidthUsageUpdated(Sender As TCPMultiServer, NewkBsRate As Double)

	Public Property DefaultCustomSentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData)

	Private _Listener As Socket = Nothing
	Private ReadOnly _Connections As New List(Of TCPMultiServerConnection)
	Private _BytesSentSinceReport As Long = 0
	Private _LastReport As DateTime = DateTime.UtcNow

	''' <summary>
	''' A snapshot, so callers may enumerate it while connections come and go.
	''' </summary>
	Public ReadOnly Property Connections As List(Of TCPMultiServerConnection)
		Get
			SyncLock _Connections
				Return _Connections.ToList()
			End SyncLock
		End Get
	End Property

	Public Sub New()
	End Sub

	Public Sub Start(ListenPort As Integer)
		Dim Listener As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
		Listener.Bind(New IPEndPoint(System.Net.IPAddress.Any, ListenPort))
		Listener.Listen(5)
		_Listener = Listener
		Listener.BeginAccept(AddressOf AcceptCallback, Listener)
	End Sub

	''' <summary>
	''' Closes the listener and every connection.
	''' </summary>
	Public Sub Shutdown()
		Dim Listener = _Listener
		_Listener = Nothing
		If Listener IsNot Nothing Then Listener.Close()
		For Each Connection In Connections
			DropConnection(Connection)
		Next
	End Sub

	Private Sub AcceptCallback(ar As IAsyncResult)
		Dim Listener = CType(ar.AsyncState, Socket)
		Dim ClientSocket As Socket = Nothing
		Try
			ClientSocket = Listener.EndAccept(ar)
		Catch ex As Exception
			' The listener was closed by Shutdown.
			Exit Sub
		End Try
		Try
			Dim NewConnection As New TCPMultiServerConnection(ClientSocket) With {.ActiveCustomSentenceSearch = DefaultCustomSentenceSearch}
			AddHandler NewConnection.NewDataReceived, AddressOf ConnectionDataReceived
			AddHandler NewConnection.ConnectionFaulted, AddressOf DropConnection
			AddHandler NewConnection.DataSent, AddressOf ConnectionDataSent
			SyncLock _Connections
				_Connections.Add(NewConnection)
			End SyncLock
			NewConnection.Start()
		Catch ex As Exception
			ClientSocket.Close()
		End Try
		If _Listener Is Listener Then
			Try
				Listener.BeginAccept(AddressOf AcceptCallback, Listener)
			Catch ex As Exception
			End Try
		End If
	End Sub

	Private Sub ConnectionDataReceived(Sender As TCPMultiServerConnection, NewData As Byte())
		RaiseEvent NewDataReceived(Sender, NewData)
	End Sub

	''' <summary>
	''' Raises ConnectionDropped once per connection, however often it faults.
	''' </summary>
	Private Sub DropConnection(Connection As TCPMultiServerConnection)
		SyncLock _Connections
			If Not _Connections.Remove(Connection) Then Exit Sub
		End SyncLock
		RemoveHandler Connection.ConnectionFaulted, AddressOf DropConnection
		Try
			Connection.Shutdown()
		Catch ex As Exception
		End Try
		RaiseEvent ConnectionDropped(Me, Connection)
	End Sub

	''' <summary>
	''' Reports the rate sent to all connections at most once a second.
	''' </summary>
	Private Sub ConnectionDataSent(Sender As TCPMultiServerConnection, BytesSent As Integer)
		Dim Rate As Double = -1
		SyncLock _Connections
			_BytesSentSinceReport += BytesSent
			Dim Elapsed = (DateTime.UtcNow - _LastReport).TotalSeconds
			If Elapsed >= 1 Then
				Rate = _BytesSentSinceReport / 1024.0 / Elapsed
				_BytesSentSinceReport = 0
				_LastReport = DateTime.UtcNow
			End If
		End SyncLock
		If Rate >= 0 Then RaiseEvent SendBandwidthUsageUpdated(Me, Rate)
	End Sub

End Class
