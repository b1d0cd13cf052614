' Keeps one outbound TCP connection to RemoteHost:RemotePort, optionally tunnelled through a
' SOCKS5 or HTTP CONNECT proxy, and reconnects by itself after failures until Shutdown is called.
' Start either connects and runs the proxy handshake on the calling thread, or hands off to
' ReconnectNow, whose BeginConnect finishes in ConnectCallback. Received bytes go through
' ReceiveCallback: the proxy handshake gets them until CurrentProxyState is Open, and
' ProcessNewData gets them after that. ActiveSocket, IsShutdown and the cached end points are
' shared by the public calls and the socket callbacks. Each failure path calls ShutdownBadSocket
' before ReconnectNow.
Imports System.Net.Sockets

Namespace CommsV2

#Region "TCP Client"
    Public Class TCPClient
        Implements IConnection

#Region "IConnection Implementation"

        Public Event StatusChanged(ByVal sender As IConnection, ByVal NewStatus As ConnectionStatus) Implements IConnection.StatusChanged
        ''' <summary>
        ''' Raised once for each message that ProcessNewData extracts, or once for each whole
        ''' received chunk when no sentence search is set.
        ''' </summary>
        Public Event NewDataReceived(ByVal sender As IConnection, ByVal RawData() As Byte) Implements IConnection.NewDataReceived
        ''' <summary>
        ''' Raised with every received chunk after the proxy handshake, after NewDataReceived has
        ''' been raised for that chunk.
        ''' </summary>
        Public Event RawDataReceived(ByVal sender As IConnection, ByVal RawData() As Byte) Implements IConnection.RawDataReceived

        ''' <summary>
        ''' Delegate that ProcessNewData calls with the accumulated UnusedBuffer; while it is
        ''' Nothing, each chunk is passed through unchanged.
        ''' </summary>
        Public Property ActiveCustomSentenceSearch() As Parsing.CustomSencenceSearch Implements IConnection.ActiveCustomSentenceSearch
        Private _MessageDelimiters As ComDelimiters = Nothing
        Public Property MessageDelimiters() As ComDelimiters Implements IConnection.MessageDelimiters
            Get
                Return _MessageDelimiters
            End Get
            Set(ByVal value As ComDelimiters)
                If value IsNot Nothing Then
                    ' Setting non-null delimiters replaces any custom search with
                    ' ParseSimpleSentence. Setting Nothing removes ParseSimpleSentence and leaves
                    ' any other search in place.
                    ActiveCustomSentenceSearch = New Parsing.CustomSencenceSearch(AddressOf ParseSimpleSentence)
                ElseIf New Parsing.CustomSencenceSearch(AddressOf ParseSimpleSentence).Equals(ActiveCustomSentenceSearch) Then
                    ActiveCustomSentenceSearch = Nothing
                End If
                _MessageDelimiters = value
            End Set
        End Property
        Private _Status As ConnectionStatus = ConnectionStatus.NotStarted
        ''' <summary>
        ''' The private setter raises StatusChanged on every assignment, even when the value does
        ''' not change. Callbacks on socket threads also assign it, so handlers can run on those
        ''' threads.
        ''' </summary>
        Public Property Status() As ConnectionStatus
            Get
                Return _Status
            End Get
            Private Set(ByVal value As ConnectionStatus)
                _Status = value
                RaiseEvent StatusChanged(Me, _Status)
            End Set
        End Property
        Public ReadOnly Property FriendlyName() As String Implements IConnection.FriendlyName
            Get
                Return "TCP Client"
            End Get
        End Property

        Public ReadOnly Property SettingsTypeName() As String Implements IConnection.SettingsTypeName
            Get
                Return GetType(TCPClientSettings).FullName
            End Get
        End Property

        Public ReadOnly Property SerializedSettings() As String Implements IConnection.SerializedSettings
            Get
                ' Only RemoteHost and RemotePort go into the serialized settings; ProxyServer and
                ' ConnectSynchronously are not written.
                Dim ReturnValue As New TCPClientSettings
                ReturnValue.RemoteHost = RemoteHost
                ReturnValue.RemotePort = RemotePort
                Return ReturnValue.Serialize
            End Get
        End Property

        Public Property Tag() As Object = Nothing

        ''' <summary>
        ''' The socket of the current connection. ConnectCallback treats a non-Nothing value as a
        ''' live connection and rejects any further socket, so ShutdownBadSocket must clear it
        ''' before a reconnect can be accepted.
        ''' </summary>
        Private ActiveSocket As Net.Sockets.Socket = Nothing
        ''' <summary>
        ''' Chooses the path in Start: True connects and runs the whole SOCKS5 handshake before
        ''' Start returns; False returns at once and connects in the background.
        ''' </summary>
        Public Property ConnectSynchronously() As Boolean = False
        ''' <summary>
        ''' Set to Now for each chunk of application data; proxy handshake replies do not update it.
        ''' </summary>
        Private LastDataEpoch As Date = DateTime.Now
        ''' <summary>
        ''' One receive buffer shared by all sockets. ReceiveCallback copies each chunk out before
        ''' the next BeginReceive overwrites it. The async path reads at most 1024 bytes per call;
        ''' the sync path starts with the full array length.
        ''' </summary>
        Private ReceiveBuffer(8192) As Byte

#End Region

#Region "TCP Client Specific"

        Public Property RemoteHost() As String

        Private _RemotePort As Integer
        Public Property RemotePort() As Integer
            Get
                Return _RemotePort
            End Get
            Set(ByVal value As Integer)
                _RemotePort = value
            End Set
        End Property


#End Region

#Region "Private variables"

        ''' <summary>
        ''' Holds received bytes across chunks until the sentence search returns what is left over,
        ''' so a message split over two reads is still found.
        ''' </summary>
        Private Property UnusedBuffer() As New List(Of Byte)
        ''' <summary>
        ''' Starts as True and is set False by Start. Every callback checks it first so that late
        ''' completions after Shutdown do nothing, and it ends the ReconnectNow loop.
        ''' </summary>
        Private Property IsShutdown() As Boolean = True

#End Region

#Region "Public API"

        Public ReadOnly Property IPAddress() As String Implements IConnection.IPAddress
            Get
                ' Reading RemoteEndPoint on a closed or disposed socket can throw; any exception
                ' falls through to the empty string.
                Try
                    If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                        Dim EP As Net.IPEndPoint = TryCast(ActiveSocket.RemoteEndPoint, Net.IPEndPoint)
                        If EP IsNot Nothing Then
                            Return EP.Address.ToString
                        End If
                    End If
                Catch ex As Exception

                End Try
                Return ""
            End Get
        End Property

        Private _RemoteEndPoint As Net.IPEndPoint = Nothing
        ''' <summary>
        ''' Dont access this directly in functions. Allways reset to nothing on shutdown
        ''' </summary>
        Private ReadOnly Property RemoteEndPoint() As Net.IPEndPoint
            Get
                ' DNS is resolved once and cached; Shutdown clears the cache so that the next
                ' Start resolves again. If the host has no IPv4 address, V4IP is Nothing and the
                ' IPEndPoint constructor throws.
                If _RemoteEndPoint Is Nothing Then
                    Dim IPArray As Net.IPAddress() = Net.Dns.GetHostAddresses(RemoteHost)
                    ' Not yet supporting IPv6
                    Dim V4IP As Net.IPAddress = IPArray.FirstOrDefault(Function(p) p.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
                    _RemoteEndPoint = New Net.IPEndPoint(V4IP, RemotePort)
                End If
                Return _RemoteEndPoint
            End Get
        End Property
        Private _ProxyEndPoint As Net.IPEndPoint = Nothing
        Private ReadOnly Property ProxyEndPoint() As Net.IPEndPoint
            Get
                ' Returns Nothing when no ProxyServer is set; it is cached the same way as
                ' RemoteEndPoint.
                If _ProxyEndPoint Is Nothing AndAlso ProxyServer IsNot Nothing Then
                    Dim IPArray As Net.IPAddress() = Net.Dns.GetHostAddresses(ProxyServer.ProxyHost)
                    'NOTE: Not yet supporting IPv6
                    Dim V4IP As Net.IPAddress = IPArray.FirstOrDefault(Function(p) p.AddressFamily = Net.Sockets.AddressFamily.InterNetwork)
                    _ProxyEndPoint = New Net.IPEndPoint(V4IP, ProxyServer.ProxyPort)
                End If
                Return _ProxyEndPoint
            End Get
        End Property

        ''' <summary>
        ''' Handshake stage. ReceiveCallback reads it to decide which reply parser gets the next
        ''' chunk, and only Open lets data reach ProcessNewData.
        ''' </summary>
        Protected Enum ProxyState
            Unknown
            Negotiating
            Authenticating
            Connecting
            Open
            OnError
        End Enum

        Private _CurrentProxyState As ProxyState = ProxyState.Unknown
        Protected Property CurrentProxyState() As ProxyState
            Get
                Return _CurrentProxyState
            End Get
            Set(ByVal value As ProxyState)
                _CurrentProxyState = value
                ' Each change is also written to the console.
                Console.WriteLine("New proxy state: " & value.ToString())
            End Set
        End Property

        ''' <summary>
        ''' SOCKS5 greeting: version 5, the number of method bytes, then the methods. Method 0 means
        ''' no authentication and method 2 means username/password. Both are offered only when
        ''' UserID and Password are both non-empty, giving {5,2,0,2}; otherwise the greeting is
        ''' {5,1,0}.
        ''' </summary>
        Protected Function GetSOCKS5ProxyNegotiationRequest() As Byte()
            Dim _RetArr As New List(Of Byte)
            _RetArr.Add(&H5)
            If ProxyServer.UserID <> "" AndAlso ProxyServer.Password <> "" Then
                _RetArr.Add(&H2) 'Number of bytes to follow
                _RetArr.Add(&H0) 'No Auth Byte
                _RetArr.Add(&H2) 'User/Pass Auth
            Else
                _RetArr.Add(&H1) 'Number of bytes to follow
                _RetArr.Add(&H0) 'No Auth Byte
            End If

            Return _RetArr.ToArray()
        End Function
        ''' <summary>
        ''' Byte 0 must be version 5 and byte 1 is the method the proxy picked. The method decides
        ''' whether the next request is the connect request or the credentials. A reply shorter than
        ''' two bytes throws on the index. A method other than 0, 2 or FF sends nothing and leaves
        ''' the state at Negotiating.
        ''' </summary>
        Protected Sub ProcessSOCKS5NegotiationResponse(ByVal socket As Net.Sockets.Socket, ByVal response() As Byte)
            If response(0) <> &H5 Then
                Throw New Exception("Proxy response error.")
            End If
            If response(1) = &H0 Then
                'No Auth needed
                Me.CurrentProxyState = ProxyState.Connecting
                socket.Send(GetSOCKS5ProxyConnectRequest())
            ElseIf response(1) = &H2 Then
                'Username/PW Auth needed
                Me.CurrentProxyState = ProxyState.Authenticating
                socket.Send(Me.GetSOCKS5ProxyAuthenticationRequest)
            ElseIf response(1) = &HFF Then
                'Unsupported Auth method.
                Throw New Exception("No supported proxy authentication methods offered.")
            End If
        End Sub
        ''' <summary>
        ''' Username/password sub-request: sub-version 1, then a length byte and the ASCII bytes of
        ''' the user id, then the same for the password. The length comes from the character count
        ''' of the string.
        ''' </summary>
        Protected Function GetSOCKS5ProxyAuthenticationRequest() As Byte()
            Dim _RetArr As New List(Of Byte)
            _RetArr.Add(&H1)
            _RetArr.Add(ProxyServer.UserID.Length())
            _RetArr.AddRange(Text.Encoding.ASCII.GetBytes(ProxyServer.UserID))
            _RetArr.Add(ProxyServer.Password.Length())
            _RetArr.AddRange(Text.Encoding.ASCII.GetBytes(ProxyServer.Password))
            Return _RetArr.ToArray()
        End Function
        Protected Sub ProcessSOCKS5AuthenticationResponse(ByVal socket As Net.Sockets.Socket, ByVal response() As Byte)
            ' Only the status byte at index 1 is checked; 0 means the credentials were accepted
            ' and the connect request is sent next.
            If response(1) = &H0 Then
                'Success!
                Me.CurrentProxyState = ProxyState.Connecting
                socket.Send(Me.GetSOCKS5ProxyConnectRequest)
            Else
                Throw New Exception("Proxy authentication failure.")
            End If

        End Sub

        Protected Function GetSOCKS5ProxyConnectRequest() As Byte()
            Dim _RetArr As New List(Of Byte)

            ' Connect request header: version 5, command 1 (CONNECT), reserved 0, address type 1
            ' (IPv4 address). The four address bytes and the two port bytes follow.
            _RetArr.AddRange(New Byte() {&H5, &H1, &H0, &H1})
            _RetArr.AddRange(RemoteEndPoint().Address.GetAddressBytes())
            ' Network order needs the port big-endian. BitConverter gives host order,
            ' little-endian on common platforms, so the bytes are reversed: port 8080 = 0x1F90
            ' gives {&H90,&H1F}, then {&H1F,&H90}.
            _RetArr.AddRange(BitConverter.GetBytes(CType(RemoteEndPoint().Port, UInt16)).Reverse())
            Return _RetArr.ToArray()
        End Function
        Protected Sub ProcessSOCKS5ConnectionResponse(ByVal response() As Byte)
            ' Byte 1 is the SOCKS reply code; 0 opens the tunnel and marks the client Connected,
            ' and any other code is put into the exception text.
            If response(1) = &H0 Then
                Me.CurrentProxyState = ProxyState.Open
                Me.Status = ConnectionStatus.Connected
            Else
                Throw New Exception("SOCKS ERROR. CODE: " & response(1).ToString())
            End If
        End Sub

        Protected Function GetHTTPProxyNegotiationRequest() As Byte()
            Dim _RetString As String = ""
            ' The CONNECT target is the already resolved IPv4 address, not the RemoteHost name, so
            ' the proxy does no DNS lookup of its own.
            _RetString &= "CONNECT " & RemoteEndPoint().Address.ToString() & ":" & RemoteEndPoint().Port.ToString() & " HTTP/1.1" & vbCrLf
            _RetString &= "Host: " & RemoteEndPoint().Address.ToString() & ":" & RemoteEndPoint().Port.ToString() & vbCrLf
            If ProxyServer.UserID <> "" Then
                ' Basic credentials are the Base64 of "user:password" in ASCII. They are added
                ' whenever UserID is non-empty, even if Password is empty.
                _RetString &= "Proxy-Authorization: Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(ProxyServer.UserID & ":" & ProxyServer.Password)) & vbCrLf
            End If
            ' The empty line ends the request headers.
            _RetString &= vbCrLf
            Return System.Text.Encoding.ASCII.GetBytes(_RetString)
        End Function
        Protected Sub ProcessHTTPNegotiationResponse(ByVal response() As Byte)
            Dim _ResponseString As String = System.Text.Encoding.ASCII.GetString(response)
            'Typically reads: "HTTP/1.0 200 Connection established"
            Dim _StatusParts() As String = _ResponseString.Split(New Char() {" "c, ControlChars.Cr, ControlChars.Lf})
            ' Splitting "HTTP/1.0 200 Connection established" on space, CR and LF gives "HTTP/1.0"
            ' then "200", so only the status code in the second token decides. Any other code, or
            ' a reply that does not start with HTTP/, throws.
            If _StatusParts.Length > 1 AndAlso _StatusParts(0).StartsWith("HTTP/", StringComparison.OrdinalIgnoreCase) AndAlso _StatusParts(1) = "200" Then
                Me.CurrentProxyState = ProxyState.Open
                Me.Status = ConnectionStatus.Connected
            Else
                Throw New Exception("HTTP Proxy Error.")
            End If
        End Sub

        ''' <summary>
        ''' Used to enable Proxy Functionality.
        ''' </summary>
        Public Property ProxyServer() As ProxyServerSettings

        Public Sub Start() Implements IConnection.Start
            IsShutdown = False
            ' Comparing with Nothing makes this catch RemoteHost Nothing or "" and RemotePort 0.
            ' IsShutdown has already been cleared above.
            If RemoteHost = "" Or RemotePort = Nothing Then
                Throw New CommsV2Exception("You can not start the TCP Client without first setting a valid remote host and remote port.")
            End If
            If ConnectSynchronously = True Then
                Dim SocketToBind As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                Try
                If ProxyServer Is Nothing Then
                    SocketToBind.Connect(RemoteEndPoint)
                    Status = ConnectionStatus.Connected
                Else
                    SocketToBind.Connect(Me.ProxyEndPoint)
                    CurrentProxyState = ProxyState.Negotiating
                    If Me.ProxyServer.ServerType = ProxyServerType.SOCKS5 Then
                        SocketToBind.Send(GetSOCKS5ProxyNegotiationRequest)
                        ' Each wait polls Available up to 100 times at 100 ms, about 10 seconds,
                        ' for at least two bytes. It throws only if nothing at all arrived, so a
                        ' single byte still goes to the parser.
                        Dim Cycles As Integer = 0
                        'Need at least 2 bytes in the buffer to start
                        While Cycles < 100 And SocketToBind.Available < 2
                            Cycles += 1
                            System.Threading.Thread.Sleep(100)
                        End While
                        Cycles = 0
                        If SocketToBind.Available = 0 Then
                            Throw New Exception("No reponse from proxy server.")
                        End If
                        ' Exactly the bytes available now are read, sized from Available, and the
                        ' whole array goes to the matching Process method.
                        Dim _Buffer(SocketToBind.Available - 1) As Byte
                        SocketToBind.Receive(_Buffer, 0, _Buffer.Length, SocketFlags.None)
                        ProcessSOCKS5NegotiationResponse(SocketToBind, _Buffer)
                        'If the return value is auth, get a response.
                        If CurrentProxyState = ProxyState.Authenticating Then
                            While Cycles < 100 And SocketToBind.Available < 2
                                Cycles += 1
                                System.Threading.Thread.Sleep(100)
                            End While
                            Cycles = 0
                            If SocketToBind.Available = 0 Then
                                Throw New Exception("No reponse from proxy server.")
                            End If
                            Dim _ResponseBuffer(SocketToBind.Available - 1) As Byte
                            SocketToBind.Receive(_ResponseBuffer, 0, _ResponseBuffer.Length, SocketFlags.None)
                            ProcessSOCKS5AuthenticationResponse(SocketToBind, _ResponseBuffer)
                        End If
                        'If everything is OK, we should get the final response here.
                        While Cycles < 100 And SocketToBind.Available < 2
                            Cycles += 1
                            System.Threading.Thread.Sleep(100)
                        End While
                        Cycles = 0
                        If SocketToBind.Available = 0 Then
                            Throw New Exception("No reponse from proxy server.")
                        End If
                        Dim _ConnectionResponseBuffer(SocketToBind.Available - 1) As Byte
                        SocketToBind.Receive(_ConnectionResponseBuffer, 0, _ConnectionResponseBuffer.Length, SocketFlags.None)
                        ProcessSOCKS5ConnectionResponse(_ConnectionResponseBuffer)
                    ElseIf Me.ProxyServer.ServerType = ProxyServerType.HTTP Then
                        Throw New Exception("Sync connections on HTTP proxies are not currently supported.")
                    End If

                End If
                Catch
                    SocketToBind.Close()
                    Throw
                End Try
                ' The socket is published and reading starts only after the handshake, so
                ' handshake replies never reach ReceiveCallback on this path.
                Me.ActiveSocket = SocketToBind
                SocketToBind.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, SocketToBind)
            Else
                'ASync
                ReconnectNow()
            End If
        End Sub
        Public Sub Shutdown() Implements IConnection.Shutdown
            IsShutdown = True
            ' PausePeriod 0 and SignalError False skip the five-second sleep and the OnError
            ' status; Closed is reported instead.
            Call ShutdownBadSocket(ActiveSocket, 0, False)
            Me.Status = ConnectionStatus.Closed
            ' Clearing the caches makes a later Start resolve the host and proxy names again.
            Me._RemoteEndPoint = Nothing
            Me._ProxyEndPoint = Nothing
        End Sub

        Public Sub Send(ByVal BytesToSend() As Byte) Implements IConnection.Send
            ' Sends are dropped without notice while shut down or between connections. A Send
            ' during the proxy handshake would go to the proxy.
            If IsShutdown = False AndAlso ActiveSocket IsNot Nothing Then
                Try
                    If BytesToSend.Length = 0 Then Exit Sub
                    ' BeginSend returns before the data is on the wire; SendCallback finishes it
                    ' with ActiveSocket as state.
                    ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, ActiveSocket)
                Catch ex As Exception
                    ' A synchronous failure tears the socket down, sleeping 5 seconds on the
                    ' caller's thread, and then starts reconnecting.
                    ShutdownBadSocket(ActiveSocket)
                    ReconnectNow()
                End Try
            End If
        End Sub

        Public Sub Send(ByVal StringToSend As String) Implements IConnection.Send
            ' ASCII encoding turns each character outside 0 to 127 into a question mark.
            Dim BytesToSend() As Byte = System.Text.Encoding.ASCII.GetBytes(StringToSend)
            Send(BytesToSend)
        End Sub

#End Region

#Region "Socket Callbacks"

        Private Sub ConnectCallback(ByVal ar As IAsyncResult)
            If IsShutdown = True Then
                ' A connect that finishes after Shutdown is closed straight away and never becomes
                ' ActiveSocket.
                DirectCast(ar.AsyncState, Net.Sockets.Socket).Close()
                Exit Sub
            End If
            Dim SocketBoundToEvent As Net.Sockets.Socket = Nothing
            Try
                SocketBoundToEvent = ar.AsyncState()
                ' EndConnect throws if the connection failed; the catch below then starts the next
                ' round of ReconnectNow.
                SocketBoundToEvent.EndConnect(ar)
                ' TCP keep-alive with a 5000 ms idle time and 1000 ms between probes, so a dead
                ' peer makes a pending receive fail instead of waiting forever.
                EnableKeepAlive(SocketBoundToEvent, 5000, 1000)
                If ActiveSocket Is Nothing Then
                    'A New successful connection(not sure if they dont throw if they connect and then reject due to being a duplicate because Dispose() has not been called.)
                    SocketBoundToEvent.BeginReceive(ReceiveBuffer, 0, 1024, SocketFlags.None, AddressOf ReceiveCallback, SocketBoundToEvent)
                    ActiveSocket = SocketBoundToEvent
                    If Me.ProxyServer Is Nothing Then
                        Status = ConnectionStatus.Connected
                    Else
                        ' With a proxy, Status stays Connecting. ReceiveCallback moves it to
                        ' Connected once ProcessSOCKS5ConnectionResponse or
                        ' ProcessHTTPNegotiationResponse accepts the proxy reply.
                        Me.CurrentProxyState = ProxyState.Negotiating
                        If Me.ProxyServer.ServerType = ProxyServerType.SOCKS5 Then
                            'Send the negotiation request along the wire to the proxy server.
                            SocketBoundToEvent.Send(GetSOCKS5ProxyNegotiationRequest())
                        ElseIf Me.ProxyServer.ServerType = ProxyServerType.HTTP Then
                            SocketBoundToEvent.Send(GetHTTPProxyNegotiationRequest())
                        End If

                    End If
                Else
                    'Reject. Duplicate Connection
                    SocketBoundToEvent.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                    SocketBoundToEvent.Close()
                    SocketBoundToEvent.Dispose()
                End If
            Catch ex As Exception
                'If Fail shutdown the bad socket and restart
                ShutdownBadSocket(SocketBoundToEvent)
                'Now we restart
                ReconnectNow()
            End Try
        End Sub
        Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
            If IsShutdown = True Then
                Exit Sub
            End If
            Dim SocketBoundToEvent As Net.Sockets.Socket = Nothing
            Try
                SocketBoundToEvent = ar.AsyncState()
                ' EndReceive returning 0 means the remote side closed the stream; errors are
                ' thrown instead.
                Dim DataLength As Integer = SocketBoundToEvent.EndReceive(ar)
                If DataLength = 0 Then
                    'The connection was gracefully(we think) or un-gracefully closed. Most likely gracefully.
                    ShutdownBadSocket(SocketBoundToEvent)
                    ReconnectNow()
                Else
                    'Proper Data Received.
                    Dim NewData(DataLength - 1) As Byte
                    ' Copied out because the next BeginReceive reuses ReceiveBuffer while handlers
                    ' may still hold this chunk.
                    Array.Copy(ReceiveBuffer, 0, NewData, 0, DataLength)
                    ' Until the tunnel is Open, each chunk is taken to be exactly one proxy reply.
                    ' Each Process method moves the state on and sends the next request, or throws
                    ' into the catch below, which reconnects.
                    If ProxyServer IsNot Nothing AndAlso CurrentProxyState <> ProxyState.Open Then
                        If Me.ProxyServer.ServerType = ProxyServerType.SOCKS5 Then
                            If CurrentProxyState = ProxyState.Negotiating Then
                                ProcessSOCKS5NegotiationResponse(ActiveSocket, NewData)
                            ElseIf CurrentProxyState = ProxyState.Authenticating Then
                                ProcessSOCKS5AuthenticationResponse(ActiveSocket, NewData)
                            ElseIf CurrentProxyState = ProxyState.Connecting Then
                                ProcessSOCKS5ConnectionResponse(NewData)
                            End If

                        ElseIf Me.ProxyServer.ServerType = ProxyServerType.HTTP Then
                            If CurrentProxyState = ProxyState.Negotiating Then
                                ProcessHTTPNegotiationResponse(NewData)
                            End If
                        End If

                    Else
                        LastDataEpoch = Now
                        ProcessNewData(NewData)
                        RaiseEvent RawDataReceived(Me, NewData)

                    End If
                    'Keep listening
                    ActiveSocket.BeginReceive(ReceiveBuffer, 0, 1024, SocketFlags.None, AddressOf ReceiveCallback, ActiveSocket)
                End If
            Catch ex As Exception
                ' A socket that is not the current ActiveSocket is just closed, so the working
                ' connection is not torn down.
                If SocketBoundToEvent IsNot Nothing AndAlso ActiveSocket IsNot Nothing AndAlso ActiveSocket IsNot SocketBoundToEvent Then
                    'A socket from an earlier connection; the current connection is unaffected.
                    SocketBoundToEvent.Close()
                    Exit Sub
                End If
                'If Fail shutdown the bad socket and restart
                ShutdownBadSocket(SocketBoundToEvent)
                'Now we restart
                ReconnectNow()

            End Try
        End Sub
        Private Sub SendCallback(ByVal ar As IAsyncResult)
            If IsShutdown = True Then
                Exit Sub
            End If
            Dim SocketBoundToEvent As Net.Sockets.Socket = Nothing
            Try
                SocketBoundToEvent = ar.AsyncState()
                Dim DataLength As Integer = SocketBoundToEvent.EndSend(ar)
                ' EndSend returning 0 bytes is treated like a closed connection.
                If DataLength = 0 Then
                    'The connection was gracefully(we think) or un-gracefully closed. Most likely gracefully.
                    ShutdownBadSocket(SocketBoundToEvent)
                    ReconnectNow()
                End If
            Catch ex As Exception
                'If Fail shutdown the bad socket and restart
                ShutdownBadSocket(SocketBoundToEvent)
                'Now we restart
                ReconnectNow()
            End Try
        End Sub

#End Region

#Region "Private Methods/Functions"

        ''' <summary>
        ''' Used by every failure path and by Shutdown. It always clears ActiveSocket, whichever
        ''' socket is passed, so ConnectCallback will accept the next connection. It then sleeps
        ''' PausePeriod on the calling thread, which for callbacks is a socket I/O thread, before
        ''' the caller reconnects.
        ''' </summary>
        Private Sub ShutdownBadSocket(ByVal BadSocket As Net.Sockets.Socket, Optional ByVal PausePeriod As Integer = 5000, Optional ByVal SignalError As Boolean = True)
            If ProxyServer IsNot Nothing Then
                CurrentProxyState = ProxyState.OnError
            End If
            If SignalError = True Then
                Me.Status = ConnectionStatus.OnError
            End If


            ActiveSocket = Nothing
            If BadSocket IsNot Nothing Then
                If BadSocket.Connected = True Then
                    BadSocket.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                End If
                BadSocket.Close()
                BadSocket.Dispose()
            End If
            System.Threading.Thread.Sleep(PausePeriod)
        End Sub

        ''' <summary>
        ''' Makes up to 5 attempts 2.5 seconds apart, but an attempt only fails here if BeginConnect
        ''' throws at once. A connect that fails later goes to ConnectCallback's catch, which calls
        ''' this again, so retries go on until IsShutdown is set.
        ''' </summary>
        Private Sub ReconnectNow()
            Dim RetryCount As Integer = 0
            Dim LaunchesSuccessful As Boolean = False
            While RetryCount < 5 And LaunchesSuccessful = False And IsShutdown = False
                RetryCount += 1
                ' Connecting is raised on every attempt.
                Status = ConnectionStatus.Connecting
                Dim ReconnectSocket As New Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
                Try
                    If ProxyServer Is Nothing Then
                        ReconnectSocket.BeginConnect(RemoteEndPoint, AddressOf ConnectCallback, ReconnectSocket)
                    Else
                        ReconnectSocket.BeginConnect(ProxyEndPoint, AddressOf ConnectCallback, ReconnectSocket)
                    End If

                    LaunchesSuccessful = True
                Catch ex As Exception
                    ReconnectSocket.Close()
                    'probably host or network down. Wait, then try again
                    Threading.Thread.Sleep(2500)
                End Try
            End While
        End Sub
        ''' <summary>
        ''' Keep alives occur quicker with a lower interval value.
        ''' </summary>
        ''' <param name="KeepAliveInterval">If 0 Disabled. if 2000, 2 second heart beat. Lower numbers more traffic = more cost = faster errors.</param>
        ''' <param name="KeepAliveWaitPeriod">Number of milliseconds to wait after each ACK Request before the next ping(Runs in parallel)</param>
        Private Sub EnableKeepAlive(ByVal SocketToMonitor As Net.Sockets.Socket, ByVal KeepAliveInterval As Integer, ByVal KeepAliveWaitPeriod As Integer)
            'Keep alive is probably good practice, but it more importantly allows us to discover connection problems.
            'Keep alives are per socket, not per application.
            Dim BytesToSet(3) As Byte
            ' The 12 bytes are the keep-alive structure the socket IOControl expects: an on/off
            ' flag, the idle time before the first probe, and the gap between probes. Each is an
            ' unsigned 32-bit value in host byte order. With 5000 and 1000 this gives {1,0,0,0,
            ' &H88,&H13,0,0, &HE8,&H03,0,0} on a little-endian machine.
            If KeepAliveInterval > 0 Then
                BytesToSet = BitConverter.GetBytes(CType(1, UInt32))
            Else
                BytesToSet = BitConverter.GetBytes(CType(0, UInt32))
            End If
            Dim KeepAliveIntervalBytes As Byte() = BitConverter.GetBytes(CType(KeepAliveInterval, UInt32))
            Dim KeepAliveWaitPeriodBytes As Byte() = BitConverter.GetBytes(CType(KeepAliveWaitPeriod, UInt32))
            Dim ReturnValArray(11) As Byte
            Array.Copy(BytesToSet, 0, ReturnValArray, 0, 4)
            Array.Copy(KeepAliveIntervalBytes, 0, ReturnValArray, 4, 4)
            Array.Copy(KeepAliveWaitPeriodBytes, 0, ReturnValArray, 8, 4)
            SocketToMonitor.IOControl(Net.Sockets.IOControlCode.KeepAliveValues, ReturnValArray, Nothing)
        End Sub

        Private Sub ProcessNewData(ByVal NewBytes() As Byte)
            If ActiveCustomSentenceSearch IsNot Nothing Then
                ' Bytes are added before any search so that a delimiter split across reads is
                ' still found in the whole buffer.
                UnusedBuffer.AddRange(NewBytes)
                If MessageDelimiters IsNot Nothing Then
                    Dim FoundEndBytes As Boolean = False
                    Dim N As Integer = 0
                    ' A cheap test before running the search: it looks in this chunk only for the
                    ' last delimiter byte and, when there is one before it, the second-to-last.
                    ' With EndBytes {13,10}, a chunk ending ...13,10 matches. A match at index 0
                    ' counts without checking the earlier byte.
                    For N = NewBytes.Length - 1 To 0 Step -1
                        If NewBytes(N) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                            If N >= 1 AndAlso MessageDelimiters.EndBytes.Length > 1 Then
                                If NewBytes(N - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then
                                    'ending char found
                                    FoundEndBytes = True
                                End If
                            Else
                                FoundEndBytes = True
                            End If
                        End If
                    Next

                    If FoundEndBytes = True Then
                        ' The search runs over all of UnusedBuffer. Each found message is raised,
                        ' and the leftover replaces the buffer; if the search returns Nothing, the
                        ' buffer keeps growing.
                        Dim ReturnValues As BufferSearchReturnData = ActiveCustomSentenceSearch(UnusedBuffer)
                        If ReturnValues IsNot Nothing Then
                            For Each FoundString In ReturnValues.FoundStrings
                                RaiseEvent NewDataReceived(Me, FoundString)
                            Next
                            UnusedBuffer = ReturnValues.RemainingBuffer
                        End If
                    End If
                Else
                    ' With no delimiters set, the custom search runs on every chunk.
                    Dim ReturnValue As BufferSearchReturnData = ActiveCustomSentenceSearch(UnusedBuffer)
                    If ReturnValue IsNot Nothing Then
                        For Each FoundString In ReturnValue.FoundStrings
                            RaiseEvent NewDataReceived(Me, FoundString)
                        Next
                        UnusedBuffer = ReturnValue.RemainingBuffer
                    End If
                End If

            Else
                'No custom search defined, just pass what came over.
                RaiseEvent NewDataReceived(Me, NewBytes)
            End If

        End Sub

        ''' <summary>
        ''' Installed by the MessageDelimiters setter only when delimiters are non-Nothing, so
        ''' MessageDelimiters is set whenever it runs. NumOfCharsAfterEndToRetrieve is passed on to
        ''' keep bytes that follow the end marker.
        ''' </summary>
        Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData
            Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
        End Function

#End Region


    End Class
#End Region

End Namespace
