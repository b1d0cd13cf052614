Imports System.Net
Imports System.Net.Sockets

Namespace CommsV2
''' <summary>
''' Implements a TCP Server for listening (typically) to a controller.
''' </summary>
Public Class TCPServer
    Implements IConnection


    ''' <summary>
    ''' This event is triggered when the server has been listening, and has accepted, a connection.
    ''' </summary>
    ''' <param name="RemoteEndPoint">The IP/Port of the remote device connecting to the server.</param>
    Public Event NewConnectionReceived(ByVal RemoteEndPoint As System.Net.IPEndPoint)
    ''' <summary>
    ''' This event is triggered when the server accepted a connection, but rejected 
    ''' it either because a connection is already established, or because the server is full.
    ''' Invariably, a connection rejection results in the connection being closed.
    ''' </summary>
    ''' <param name="RemoteEndPoint">The IP/Port of the remote device connecting to the server.</param>
    ''' <param name="Reason">The reason the connection was rejected.</param>
    Public Event NewConnectionRejected(ByVal RemoteEndPoint As System.Net.IPEndPoint, ByVal Reason As String)
    ''' <summary>
    ''' The server is designed to be extremely robust, when a fatal error (usually related to
    ''' the socket connectivity) is raised, the server is restarted. This event does not usually
    ''' need to be handled.
    ''' </summary>
    ''' <param name="Message">The fatal error message.</param>
    Public Event FatalErrorOccured(ByVal Message As String)

    Private _ActiveCustomSentenceSearch As Parsing.CustomSencenceSearch
    Public Property ActiveCustomSentenceSearch() As Parsing.CustomSencenceSearch Implements IConnection.ActiveCustomSentenceSearch
        Get
            Return _ActiveCustomSentenceSearch
        End Get
        Set(ByVal value As Parsing.CustomSencenceSearch)
            _ActiveCustomSentenceSearch = value
        End Set
    End Property

    Private _MessageDelimiters As ComDelimiters = Nothing
    ''' <summary>
    ''' Describes how to parse a sentence into its response, or end of data transmission char(s).
    ''' Setting this to a value other than NOTHING will automatically route all incomming 
    ''' data through the sentence parsing engine.
    ''' </summary>
    Public Property MessageDelimiters() As ComDelimiters Implements IConnection.MessageDelimiters
        Get
            Return _MessageDelimiters
        End Get
        Set(ByVal value As ComDelimiters)
            ' Only a non-Nothing value installs ParseSimpleSentence, replacing any custom search.
            ' Setting Nothing removes ParseSimpleSentence and leaves any other search in place.
            If value IsNot Nothing Then
                ActiveCustomSentenceSearch = New Parsing.CustomSencenceSearch(AddressOf ParseSimpleSentence)
            ElseIf New Parsing.CustomSencenceSearch(AddressOf ParseSimpleSentence).Equals(ActiveCustomSentenceSearch) Then
                ActiveCustomSentenceSearch = Nothing
            End If
            _MessageDelimiters = value
        End Set
    End Property

    Private _Status As ConnectionStatus = ConnectionStatus.NotStarted
    Public Property Status() As ConnectionStatus
        Get
            Return _Status
        End Get
        Set(ByVal value As ConnectionStatus)
            _Status = value
            ' Raised on every assignment, even when the value is unchanged. Error paths raise
            ' OnError and then Listening in quick succession.
            RaiseEvent StatusChanged(Me, _Status)
        End Set
    End Property

    ''' <summary>
    ''' Readonly implementation of the FriendlyName property.
    ''' </summary>
    Public ReadOnly Property FriendlyName() As String Implements IConnection.FriendlyName
        Get
            Return "TCP Server"
        End Get
    End Property

    ''' <summary>
    ''' Readonly implementation of the SettingsTypeName property.
    ''' </summary>
    Public ReadOnly Property SettingsTypeName() As String Implements IConnection.SettingsTypeName
        Get
            Return GetType(TCPServerSettings).FullName
        End Get
    End Property

    ''' <summary>
    ''' Readonly implementation of the SerializesSettings property.
    ''' </summary>
    Public ReadOnly Property SerializedSettings() As String Implements IConnection.SerializedSettings
        Get
            ' Only ListenPort is persisted. The inactivity settings return to their defaults when
            ' a server is rebuilt from these settings.
            Return (New TCPServerSettings With {.ListenPort = Me.ListenPort}).Serialize
        End Get
    End Property

    Private _ListenPort As Integer = 0
    ''' <summary>
    ''' Hold which port the TCPServer will listen on.
    ''' </summary>
    Public Property ListenPort() As Integer
        Get
            Return _ListenPort
        End Get
        Set(ByVal value As Integer)
            _ListenPort = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the IP address of the connected remote host.
    ''' </summary>
    Public ReadOnly Property RemoteHost() As System.Net.IPAddress
        Get
            If ActiveSocket IsNot Nothing Then
                Return DirectCast(ActiveSocket.RemoteEndPoint, System.Net.IPEndPoint).Address
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The check runs every 5 seconds, so a drop can come up to about 5 seconds after the cutoff
    ''' passes.
    ''' </summary>
    Private _InactivityCutoff As Long = 60
    ''' <summary>
    ''' Holds the number of seconds after the most recent data exchange when the connection should be dropped. This is used to clean up lost connections such as when a cell modem with a TCP connection is power cycled without first closing the connection. (Any value <= 0 is infinite)
    ''' </summary>
    Public Property InactivityCutoff() As Long
        Get
            Return _InactivityCutoff
        End Get
        Set(ByVal value As Long)
            _InactivityCutoff = value
        End Set
    End Property

    Private _InactivityTimerActive As Boolean = False
    ''' <summary>
    ''' Determines if the server should (if a connection is established) drop an established connection when it's lived for a long time with no data exchanges.
    ''' </summary>
    Public Property InactivityTimerActive() As Boolean
        Get
            Return _InactivityTimerActive
        End Get
        Set(ByVal value As Boolean)
            _InactivityTimerActive = value
        End Set
    End Property

    Private InactivityTimer As System.Threading.Timer

    Private ActiveSocket As Socket = Nothing
    ''' <summary>
    ''' Set only on received data. The inactivity check uses LastDataReceiptEpoch, which accept and
    ''' send completions also refresh.
    ''' </summary>
    Private LastDataEpoch As Date = Date.Now
    ''' <summary>
    ''' Shared by every receive. Each read is copied out before the next BeginReceive can overwrite
    ''' it.
    ''' </summary>
    Private ReceiveBuffer(8191) As Byte

    Private _UnusedBuffer As New List(Of Byte)
    Private Property UnusedBuffer() As List(Of Byte)
        Get
            Return _UnusedBuffer
        End Get
        Set(ByVal value As List(Of Byte))
            _UnusedBuffer = value
        End Set
    End Property

    Private _IsShutdown As Boolean = True
    Private Property IsShutdown() As Boolean
        Get
            Return _IsShutdown
        End Get
        Set(ByVal value As Boolean)
            _IsShutdown = value
        End Set
    End Property

    Private Listener As Socket


    ''' <summary>
    ''' Get's the IP Address of the Remote Client Socket.
    ''' </summary>
    Public ReadOnly Property IPAddress() As String Implements IConnection.IPAddress
        Get
            ' Returns an empty string when no client is connected or the endpoint cannot be read.
            ' The catch covers the socket being closed by another callback thread meanwhile.
            Try
                If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                    Dim t As System.Net.IPEndPoint = TryCast(ActiveSocket.RemoteEndPoint, System.Net.IPEndPoint)
                    If t IsNot Nothing Then
                        Return t.Address.ToString
                    End If
                End If
            Catch ex As Exception
                'just in case there is a remoteaddress call when the socket is being serviced
            End Try
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Starts to listen for a client to connect.
    ''' </summary>
    Public Sub Start() Implements IConnection.Start
        IsShutdown = False

        ' Binding to port 0 would let the OS pick a free port that a remote device could not know.
        If ListenPort = 0 Then
            Throw New Exception("You can not start the TCP Server without first setting a valid listen port.")
        End If

        ' Shutdown sets Listener back to Nothing, so this throws only while the server is still
        ' running.
        If Listener Is Nothing Then
            Listener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ' IPAddress.Any accepts on every local IPv4 interface. A port already in use makes
            ' Bind throw before listening starts.
            Try
                Listener.Bind(New IPEndPoint(System.Net.IPAddress.Any, ListenPort))
            Catch
                Listener.Close()
                Listener = Nothing
                Throw
            End Try
        Else
            Throw New Exception("A TCPServer can only be started once. Dispose of the old server and create a new one.")
        End If

        ' Up to 5 pending connections queue until AcceptCallback takes them. While a client is
        ' active, each one taken is rejected.
        Listener.Listen(5)
        ' AcceptCallback calls BeginAccept again after each accept, so one accept stays pending and
        ' the server keeps listening after a client is lost.
        Listener.BeginAccept(AddressOf AcceptCallback, Nothing)
        Status = ConnectionStatus.Listening

        'start the inactivity timer
        InactivityTimer = New System.Threading.Timer(AddressOf InactivityTimerElapsed, Nothing, 5000, 5000)
    End Sub

    ''' <summary>
    ''' Shuts down the TCP Server, releases the port.
    ''' </summary>
    Public Sub Shutdown() Implements IConnection.Shutdown
        ' Set before the sockets are closed, so the callbacks their closing completes see it and
        ' exit instead of re-arming accept.
        IsShutdown = True
        If ActiveSocket IsNot Nothing Then
            If ActiveSocket.Connected Then
                ActiveSocket.Shutdown(SocketShutdown.Both)
            End If
            ActiveSocket.Close()
            ActiveSocket.Dispose()
            ActiveSocket = Nothing
        End If

        If Listener IsNot Nothing Then
            Listener.Close()
            Listener.Dispose()
            Listener = Nothing

            'stop the inactivity timer
            If InactivityTimer IsNot Nothing Then
                InactivityTimer.Dispose()
                InactivityTimer = Nothing
            End If
        End If
        Status = ConnectionStatus.Closed
    End Sub

    ''' <summary>
    ''' Sends bytes of data through the connection.
    ''' </summary>
    Public Sub Send(ByVal BytesToSend() As Byte) Implements IConnection.Send
        Try
            If ActiveSocket IsNot Nothing Then
                ' The socket goes in as state so SendCallback ends and, on failure, closes the
                ' socket this send used, whatever ActiveSocket holds by then.
                ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, ActiveSocket)
            End If
        Catch ex As Exception
            ' A failure to start a send drops the client and returns to listening instead of
            ' passing the error to the caller.
            Status = ConnectionStatus.OnError
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected Then
                    ActiveSocket.Shutdown(SocketShutdown.Both)
                End If
                ActiveSocket.Close()
                ActiveSocket.Dispose()
                ActiveSocket = Nothing
            End If
            Status = ConnectionStatus.Listening
        End Try
    End Sub

    ''' <summary>
    ''' Sends a String (ascii) through the Stream.
    ''' </summary>
    Public Sub Send(ByVal StringToSend As String) Implements IConnection.Send
        ' Characters outside ASCII are sent as '?'.
        Dim SendBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(StringToSend)
        Send(SendBytes)
    End Sub

    Private Sub AcceptCallback(ByVal ar As IAsyncResult)
        LastDataReceiptEpoch = Date.Now.ToUniversalTime
        ' Every socket callback checks this first, so completions that fire after Shutdown do
        ' nothing.
        If IsShutdown Then Exit Sub
        Dim TempSocket As Socket = Nothing
        Try

            TempSocket = Listener.EndAccept(ar)

            'allow only one active socket at a time. if there is already a connection, kill subsequent ones.
            If ActiveSocket Is Nothing Then
                'start receiving
                TempSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, TempSocket)

                'make the one valid connection the active socket
                ActiveSocket = TempSocket
                ' Raised after ActiveSocket is set and receiving has started, so a handler can
                ' Send straight away.
                RaiseEvent NewConnectionReceived(DirectCast(TempSocket.RemoteEndPoint, System.Net.IPEndPoint))

                Status = ConnectionStatus.Connected
            Else
                'already connected, drop the connection and shame on the connector.
                Dim RejectedEndPoint As System.Net.IPEndPoint = DirectCast(TempSocket.RemoteEndPoint, System.Net.IPEndPoint)
                If TempSocket.Connected Then
                    TempSocket.Shutdown(SocketShutdown.Both)
                End If
                TempSocket.Close()
                TempSocket.Dispose()
                RaiseEvent NewConnectionRejected(RejectedEndPoint, "A connection is already active with: " & ActiveSocket.RemoteEndPoint.ToString)
            End If

            'get the next connection coming in (after a drop or a rejected connection)
            Listener.BeginAccept(AddressOf AcceptCallback, Nothing)

        Catch ex As Exception
            ' An accept failure also drops the current client, not just the new socket.
            Status = ConnectionStatus.OnError
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected Then
                    Try
                        ActiveSocket.Shutdown(SocketShutdown.Both)
                    Catch

                    End Try
                End If
                ActiveSocket.Close()
                ActiveSocket.Dispose()
                ActiveSocket = Nothing
            End If

            If TempSocket IsNot Nothing Then
                If TempSocket.Connected Then
                    Try
                        TempSocket.Shutdown(SocketShutdown.Both)
                    Catch
                        'already shutting down, do nothing.
                    End Try
                End If
                TempSocket.Close()
                TempSocket.Dispose()
            End If
            Status = ConnectionStatus.Listening
            Listener.BeginAccept(AddressOf AcceptCallback, Nothing)
        End Try
    End Sub

    Private Sub SendCallback(ByVal ar As IAsyncResult)
        ' Completed sends count as activity, so a connection that only sends is never dropped as
        ' idle.
        LastDataReceiptEpoch = Date.Now.ToUniversalTime
        If IsShutdown Then Exit Sub
        Dim TempSocket As Socket = Nothing
        Try
            'end the send
            If ar.AsyncState IsNot Nothing Then
                TempSocket = DirectCast(ar.AsyncState, Socket)
            Else
                Throw New Exception("Error: The initiating socket was missing.")
            End If
            TempSocket.EndSend(ar)
        Catch ex As Exception
            Status = ConnectionStatus.OnError
            ' A failed send drops the whole connection and returns to listening.
            ActiveSocket = Nothing
            If TempSocket IsNot Nothing Then
                If TempSocket.Connected Then
                    Try
                        TempSocket.Shutdown(SocketShutdown.Both)
                    Catch
                        'already shutting down, do nothing.
                    End Try
                End If
                TempSocket.Close()
                TempSocket.Dispose()
            End If
            Status = ConnectionStatus.Listening
        End Try
    End Sub

    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        LastDataReceiptEpoch = Date.Now.ToUniversalTime
        If IsShutdown Then Exit Sub
        Dim TempSocket As Socket = Nothing
        Try
            'get the source socket
            If ar.AsyncState IsNot Nothing Then
                TempSocket = DirectCast(ar.AsyncState, Socket)
            Else
                Throw New Exception("Error: The initiating socket was missing.")
            End If
            'finish the read
            Dim ReadCount As Integer = TempSocket.EndReceive(ar)

            'if the connection is closed... this signifies a connection close event.
            If ReadCount = 0 Then
                'ending with an empty count usually indicates a close. treat it such and begin listening again.
                ActiveSocket = Nothing
                If TempSocket IsNot Nothing Then
                    If TempSocket.Connected Then
                        TempSocket.Shutdown(SocketShutdown.Both)
                    End If
                    TempSocket.Close()
                    TempSocket.Dispose()
                End If
                Status = ConnectionStatus.Listening
            Else
                'save the most recent data receive event
                LastDataEpoch = Date.Now

                'get the bytes from the receive buffer
                Dim ResultBytes(ReadCount - 1) As Byte

                'copy just the valid data into the result byte array
                Array.Copy(ReceiveBuffer, 0, ResultBytes, 0, ReadCount)

                'send the data to be filtered/checked
                ProcessNewData(ResultBytes)

                ' Raised after ProcessNewData, so NewDataReceived for complete messages comes
                ' before RawDataReceived for the same read. Both run on the receive thread and
                ' delay the next BeginReceive.
                RaiseEvent RawDataReceived(Me, ResultBytes)

                'restart receive
                If IsShutdown Then Exit Sub
                ActiveSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, ActiveSocket)

            End If
        Catch ex As Exception
            Status = ConnectionStatus.OnError
            ActiveSocket = Nothing
            If TempSocket IsNot Nothing Then
                If TempSocket.Connected Then
                    Try
                        TempSocket.Shutdown(SocketShutdown.Both)
                    Catch
                        'already shutting down, do nothing.
                    End Try
                End If
                TempSocket.Close()
                TempSocket.Dispose()
            End If
            Status = ConnectionStatus.Listening
        End Try
    End Sub

    Private _LastDataReceiptEpoch As Date = Now.ToUniversalTime
    Private Property LastDataReceiptEpoch() As Date
        Get
            Return _LastDataReceiptEpoch
        End Get
        Set(ByVal value As Date)
            _LastDataReceiptEpoch = value
        End Set
    End Property

    ''' <summary>
    ''' The timer is stopped during the check so a slow close cannot overlap the next tick. When
    ''' InactivityTimerActive is False, the timer keeps firing and does nothing.
    ''' </summary>
    Private Sub InactivityTimerElapsed(ByVal state As Object)
        'only execute if the inacitivity timer is actually enabled.
        If InactivityTimerActive = True Then
            'disable the timer
            InactivityTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)


            Try
                ' DateDiff counts whole-second boundaries, and both times are UTC, so a
                ' daylight-saving change does not trigger a drop. With a cutoff of 60 and a tick
                ' every 5 s, a drop comes just over 60 s after the last activity plus up to one
                ' tick.
                If ActiveSocket IsNot Nothing AndAlso DateDiff(DateInterval.Second, LastDataReceiptEpoch, Date.Now.ToUniversalTime) > InactivityCutoff Then

                    'close the port
                    Status = ConnectionStatus.Closed
                    If ActiveSocket IsNot Nothing Then
                        If ActiveSocket.Connected Then
                            ActiveSocket.Shutdown(SocketShutdown.Both)
                        End If
                        ActiveSocket.Close()
                        ActiveSocket.Dispose()
                        ActiveSocket = Nothing
                    End If
                    Status = ConnectionStatus.Listening

                End If

            Catch ex As Exception
                'do nothing, likely that the state changed as this time was being set; do not log error, only errors that can't be recovered from should be logged.
            End Try

            'restart the timer
            InactivityTimer.Change(5000, 5000)
        End If
    End Sub

    ''' <summary>
    ''' Builds the 12-byte layout of the Windows tcp_keepalive structure: on/off flag, then
    ''' keepalive time, then retry interval, each as a 4-byte unsigned value in machine byte order.
    ''' For example, (5000, 1000) on a little-endian machine gives 01 00 00 00, 88 13 00 00, E8 03
    ''' 00 00.
    ''' </summary>
    Protected Function GetKeepAliveBytes(ByVal KeepAliveInterval As Integer, ByVal KeepAliveWaitPeriod As Integer) As Byte()


        Dim OnOffBytes(3) As Byte
        ' A non-positive interval clears the on/off flag, but the interval and wait period are
        ' still written to the structure.
        If KeepAliveInterval > 0 Then
            OnOffBytes = BitConverter.GetBytes(CUInt(1))
        Else
            OnOffBytes = BitConverter.GetBytes(CUInt(0))
        End If

        ' CUInt throws OverflowException for a negative value, so a negative interval or wait
        ' period fails here instead of yielding a byte array.
        Dim IntervalBytes As Byte() = BitConverter.GetBytes(CUInt(KeepAliveInterval))
        Dim WaitPeriodBytes As Byte() = BitConverter.GetBytes(CUInt(KeepAliveWaitPeriod))

        Dim KeepaliveBytes(11) As Byte
        Array.Copy(OnOffBytes, 0, KeepaliveBytes, 0, 4)
        Array.Copy(IntervalBytes, 0, KeepaliveBytes, 4, 4)
        Array.Copy(WaitPeriodBytes, 0, KeepaliveBytes, 8, 4)

        Return KeepaliveBytes

    End Function

    ''' <summary>
    ''' With a search installed, every read is appended to UnusedBuffer. Bytes stay there until a
    ''' search returns a result, so a message split across several reads is still found.
    ''' </summary>
    Private Sub ProcessNewData(ByVal NewBytes() As Byte)
        'search for patterns

        If ActiveCustomSentenceSearch IsNot Nothing Then
            UnusedBuffer.AddRange(NewBytes)
            If MessageDelimiters IsNot Nothing Then
                Dim RunSentenceSearch As Boolean = False
                Dim i As Integer = 0

                ' Scans the whole new chunk for the final delimiter byte, preceded by the
                ' next-to-last one when EndBytes has two or more bytes. Only the newest read is
                ' checked, and only the last two delimiter bytes are compared.
                For i = NewBytes.Length - 1 To 0 Step -1
                    If NewBytes(i) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                        ' When the match is at index 0, the preceding byte lies in an earlier
                        ' read, so the search runs without checking it.
                        If i >= 1 And MessageDelimiters.EndBytes.Length > 1 Then
                            If NewBytes(i - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then
                                RunSentenceSearch = True
                            End If
                        Else
                            RunSentenceSearch = True
                        End If
                    End If
                Next
                If RunSentenceSearch Then
                    ' A Nothing result leaves UnusedBuffer untouched, so those bytes are searched
                    ' again together with the next read.
                    Dim SentenceSearch As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)

                    If SentenceSearch IsNot Nothing Then
                        For Each NewDataBytes As Byte() In SentenceSearch.FoundStrings
                            RaiseEvent NewDataReceived(Me, NewDataBytes)
                        Next
                        'save where we are up to
                        UnusedBuffer = SentenceSearch.RemainingBuffer
                        Exit Sub
                    End If
                End If
            Else
                ' A custom search with no delimiters runs on every read, because there is no end
                ' marker to wait for.
                Dim SentenceSearch As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)

                If SentenceSearch IsNot Nothing Then
                    For Each NewDataBytes As Byte() In SentenceSearch.FoundStrings
                        RaiseEvent NewDataReceived(Me, NewDataBytes)
                    Next
                    'save where we are up to
                    UnusedBuffer = SentenceSearch.RemainingBuffer
                    Exit Sub
                End If
            End If
        Else
            ' With no search installed, each read is passed on exactly as received, so one message
            ' may arrive split or merged with another.
            RaiseEvent NewDataReceived(Me, NewBytes)
            Exit Sub
        End If

    End Sub

    Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        ' Reads MessageDelimiters at call time, so changing the delimiters affects the next search
        ' without installing a new delegate.
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function


    Public Event RawDataReceived As IConnection.RawDataReceivedEventHandler Implements IConnection.RawDataReceived
    Public Event NewDataReceived As IConnection.NewDataReceivedEventHandler Implements IConnection.NewDataReceived
    Public Event StatusChanged As IConnection.StatusChangedEventHandler Implements IConnection.StatusChanged

End Class
End Namespace
