Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace CommsV2
    ''' <summary>
    ''' Listens on a TCP port and runs each accepted client as a TCPMultiServerConnection. Complete
    ''' sentences found by DefaultCustomSentenceSearch come out of NewDataReceived; a faulted or
    ''' closed connection is removed and reported once through ConnectionDropped.
    ''' </summary>
    Public Class TCPMultiServer

#Region "Public Events"
        ''' <summary>
        ''' Raised on the accept thread after the connection is listed but before it starts
        ''' receiving, so a handler can still set MessageDelimiters or InactivityTimerActive, which
        ''' the connection's Start reads.
        ''' </summary>
        Public Event NewConnectionReceived(NewConnection As TCPMultiServerConnection)
        ''' <summary>
        ''' Raised on the receive thread of the sending connection, so handlers for different
        ''' clients can run at the same time.
        ''' </summary>
        Public Event NewDataReceived(Sender As TCPMultiServerConnection, NewData As Byte())
        ''' <summary>
        ''' Raised at most once per connection, because ConnectionFaulted goes on only for the call
        ''' that removed it from the list.
        ''' </summary>
        Public Event ConnectionDropped(Sender As TCPMultiServer, DroppedConnection As TCPMultiServerConnection)
        ''' <summary>Raised once a second with the send rate of all connections, in kB/s.</summary>
        Public Event SendBandwidthUsageUpdated(Sender As TCPMultiServer, NewkBsRate As Double)
#End Region

#Region "Public Properties"
        ''' <summary>The sentence search given to every new connection.</summary>
        Public Property DefaultCustomSentenceSearch As Parsing.CustomSencenceSearch

        ''' <summary>A snapshot of the open connections.</summary>
        Public ReadOnly Property Connections As IList(Of TCPMultiServerConnection)
            Get
                SyncLock ConnectionList
                    Return ConnectionList.ToList
                End SyncLock
            End Get
        End Property
#End Region

#Region "Private Objects"
        ''' <summary>
        ''' Also serves as the lock object for every read and change of the list.
        ''' </summary>
        Private ReadOnly ConnectionList As New List(Of TCPMultiServerConnection)
        Private Listener As Socket = Nothing
        Private BandwidthTimer As Timer = Nothing
        ''' <summary>
        ''' Shared by the send callbacks of all connections and by the timer, so it is touched only
        ''' through Interlocked.
        ''' </summary>
        Private BytesSentSinceUpdate As Long = 0
        Private LastBandwidthUpdate As DateTime = DateTime.UtcNow
#End Region

#Region "Startup and Shutdown"
        Public Sub Start(ListenPort As Integer)
            Listener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Listener.Bind(New IPEndPoint(Net.IPAddress.Any, ListenPort))
            ' Accepts only IPv4 clients on every local interface, with a backlog of 100 pending
            ' clients.
            Listener.Listen(100)
            ' The listener goes in as state, so the callback keeps working with this socket after
            ' Shutdown has set the field to Nothing.
            Listener.BeginAccept(AddressOf AcceptCallback, Listener)

            ' Reset here so the first rate covers only the time since listening began. The timer
            ' first fires one second later and then every second.
            LastBandwidthUpdate = DateTime.UtcNow
            BandwidthTimer = New Timer(AddressOf BandwidthTimerElapsed, Nothing, 1000, 1000)
        End Sub

        Public Sub Shutdown()
            If BandwidthTimer IsNot Nothing Then
                ' Stopped first, so no rate events follow the shutdown.
                BandwidthTimer.Dispose()
                BandwidthTimer = Nothing
            End If

            If Listener IsNot Nothing Then
                ' Closing the listener completes the pending accept with ObjectDisposedException,
                ' which AcceptCallback treats as the end of accepting.
                Listener.Close()
                Listener = Nothing
            End If

            ' Connections returns a copy, so ConnectionFaulted can remove each entry from
            ' ConnectionList without disturbing this loop.
            For Each aConnection In Connections
                ConnectionFaulted(aConnection)
            Next
        End Sub
#End Region

#Region "Connection Management"
        Private Sub AcceptCallback(ar As IAsyncResult)
            Dim listenSocket As Socket = CType(ar.AsyncState, Socket)
            Dim newSocket As Socket
            Try
                newSocket = listenSocket.EndAccept(ar)
            Catch ex As ObjectDisposedException
                'The listener was closed by Shutdown
                Return
            Catch ex As SocketException
                ' A failed accept is skipped, but accepting still continues below.
                newSocket = Nothing
            End Try

            'Keep accepting further clients
            Try
                ' Re-armed before the new client is set up, so other clients can be accepted while
                ' this one starts.
                listenSocket.BeginAccept(AddressOf AcceptCallback, listenSocket)
            Catch ex As ObjectDisposedException
            End Try

            If newSocket Is Nothing Then Return

            ' DefaultCustomSentenceSearch is read at accept time, so changing it later affects
            ' only clients accepted afterwards.
            Dim newConnection As New TCPMultiServerConnection(newSocket) With {.ActiveCustomSentenceSearch = DefaultCustomSentenceSearch}
            AddHandler newConnection.NewDataReceived, AddressOf ConnectionNewDataReceived
            AddHandler newConnection.ConnectionFaulted, AddressOf ConnectionFaulted
            AddHandler newConnection.DataSent, AddressOf ConnectionDataSent
            ' Handlers are attached and the connection is listed before Start, so a fault on the
            ' first receive finds it in the list and is reported.
            SyncLock ConnectionList
                ConnectionList.Add(newConnection)
            End SyncLock
            RaiseEvent NewConnectionReceived(newConnection)

            Try
                newConnection.Start()
            Catch ex As Exception
                ' A failure to begin receiving removes the connection and raises ConnectionDropped
                ' like any other fault.
                ConnectionFaulted(newConnection)
            End Try
        End Sub

        Private Sub ConnectionFaulted(FaultedConnection As TCPMultiServerConnection)
            Dim Removed As Boolean
            SyncLock ConnectionList
                ' List.Remove returns True only for the call that actually removed the entry, so
                ' repeated fault reports from receive, send and Shutdown end here.
                Removed = ConnectionList.Remove(FaultedConnection)
            End SyncLock
            If Not Removed Then Return

            'Shutdown raises ConnectionFaulted again, which finds the connection already removed
            Try
                FaultedConnection.Shutdown()
            Catch ex As Exception
            End Try

            RaiseEvent ConnectionDropped(Me, FaultedConnection)
        End Sub

        Private Sub ConnectionNewDataReceived(Sender As TCPMultiServerConnection, NewData As Byte())
            RaiseEvent NewDataReceived(Sender, NewData)
        End Sub
#End Region

#Region "Bandwidth"
        Private Sub ConnectionDataSent(Sender As TCPMultiServerConnection, BytesSent As Integer)
            ' Interlocked keeps concurrent sends on different connections from losing counts.
            Interlocked.Add(BytesSentSinceUpdate, BytesSent)
        End Sub

        Private Sub BandwidthTimerElapsed(state As Object)
            Dim now As DateTime = DateTime.UtcNow
            ' Uses the measured interval rather than assuming one second, since timer callbacks
            ' can run late. For example, 5120 bytes over 1.25 s gives 5120 / 1024 / 1.25 = 4 kB/s.
            Dim seconds As Double = (now - LastBandwidthUpdate).TotalSeconds
            LastBandwidthUpdate = now
            ' Reads and zeroes the count in one step, so bytes sent while the event runs are
            ' counted in the next interval.
            Dim bytes As Long = Interlocked.Exchange(BytesSentSinceUpdate, 0)
            If seconds > 0 Then
                RaiseEvent SendBandwidthUsageUpdated(Me, bytes / 1024.0# / seconds)
            End If
        End Sub
#End Region

    End Class
End Namespace
