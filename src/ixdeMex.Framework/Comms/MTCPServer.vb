Imports ixdeMex.Framework.Comms.Parsing
Namespace Comms
''' <summary>
''' The server listens for connections thta will be passed to the NewConnection function.
''' One major function of the server is to provide network connection managment, for instance to detect and remove inactive TCP connections.
''' </summary>
''' <remarks>
''' This allows the server to manage the connections available to the source application and characterize additional events that can be fired to the source application.
''' </remarks>
Public MustInherit Class MTCPServer
    Implements IMTCPServer

#Region "Properties"

    ''' <summary>
    ''' Holds the main listener used to accept all incoming connections
    ''' </summary>
    Private _TCPListener As System.Net.Sockets.Socket = Nothing
    Private Property TCPListener() As Net.Sockets.Socket
        Get
            Return _TCPListener
        End Get
        Set(ByVal value As Net.Sockets.Socket)
            _TCPListener = value
        End Set
    End Property


    Private _Connections As IList(Of IMTCPConnection) = New List(Of IMTCPConnection)

    ''' <summary>
    ''' Provides access to all currently active connections.
    ''' </summary>
    Public ReadOnly Property Connections() As IList(Of IMTCPConnection) Implements IMTCPServer.Connections
        Get
            Return _Connections
        End Get
    End Property

    Private _DefaultParsingFunction As Parsing.CustomSencenceSearch
    Private Property DefaultParsingFunction As Parsing.CustomSencenceSearch
        Get
            Return _DefaultParsingFunction
        End Get
        Set(ByVal value As Parsing.CustomSencenceSearch)
            _DefaultParsingFunction = value
        End Set
    End Property

    Private _DefaultParsingDelimiters As ComDelimiters
    Public Property DefaultParsingDelimiters As ComDelimiters
        Get
            Return _DefaultParsingDelimiters
        End Get
        Set(ByVal value As ComDelimiters)
            _DefaultParsingDelimiters = value
        End Set
    End Property


    Private _MaxConnections As Integer = 100
    Public Property MaxConnections As Integer
        Get
            Return _MaxConnections
        End Get
        Set(ByVal value As Integer)
            _MaxConnections = value
        End Set
    End Property


#Region "Inactivity Managment"
    Private _InactivityTimerActivated As Boolean = False
    Public Property InactivityTimerActivated As Boolean
        Get
            Return _InactivityTimerActivated
        End Get
        Set(ByVal value As Boolean)
            _InactivityTimerActivated = value
        End Set
    End Property


    Private InactivityTimer As System.Threading.Timer
    Private _InactivitySecondsAllowed As Integer = 120
    Public Property InactivitySecondsAllowed As Integer
        Get
            Return _InactivitySecondsAllowed
        End Get
        Set(ByVal value As Integer)
            _InactivitySecondsAllowed = value
        End Set
    End Property

#End Region

#End Region

#Region "Constructors"
    Protected Sub New()

    End Sub
#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Provides a hook into the raw data received event. The assumption is that the server imheriting class will be overriding this method when needed.
    ''' </summary>
    Protected Overridable Sub RawDataReceived(ByVal Sender As IMTCPConnection, ByVal NewData() As Byte)

        'If you need to trap the real time raw data before it gets processed for complete sentences, you should override this sub.
        'If you want to retain the base functionality, make sure you call this as the last step in your overridden version. 

    End Sub

    ''' <summary>
    ''' Instructs the network layer to begin accepting connections on the specific port.  
    ''' If the library is under heavy load, this should be the last to be called during startup of your server in order to allow 
    ''' </summary>
    Public Sub Listen(ByVal NewListenPort As Integer) Implements IMTCPServer.Listen

        ' Only create a new listener if we have not been instructed to use an existing one
        If _TCPListener Is Nothing Then
            _TCPListener = New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            _TCPListener.Bind(New Net.IPEndPoint(System.Net.IPAddress.Any, NewListenPort))
        End If

        ' No MatterListener is created, start it..
        TCPListener.Listen(5)
        TCPListener.BeginAccept(AddressOf AcceptCallback, TCPListener)


        If InactivityTimerActivated Then
            'Start the inactivity timer
            InactivityTimer = New System.Threading.Timer(AddressOf InactivityTimerElapsed, Nothing, 60000, 60000)
        End If

    End Sub

    Public Sub Listen(ByVal NewListenPort As Integer, ByVal ParsingFunctionToUse As Parsing.CustomSencenceSearch) Implements IMTCPServer.Listen
        DefaultParsingFunction = ParsingFunctionToUse
        Listen(NewListenPort)
    End Sub

    Public Sub Listen(ByVal NewListenPort As Integer, ByVal ComDelimitersToUse As ComDelimiters) Implements IMTCPServer.Listen
        DefaultParsingDelimiters = ComDelimitersToUse
        Listen(NewListenPort)
    End Sub

    ''' <summary>
    ''' Disables all inbound connections from being created and closes all current connections, including closing the listener if present.
    ''' </summary>
    Public Sub Close() Implements IMTCPServer.Close

        ' Close all connections. Not closing the connection reader threads will keep the reader thread active... We kill it and dispose of the socket

        While Connections.Count > 0
            Dim SocketInfo As String = Connections.Item(0).Socket.RemoteEndPoint.ToString()
            Connections.Item(0).Close()
            Connections.Remove(Connections.Item(0))
            Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - Connection from " & SocketInfo & " closed. Total Connections: " & Connections.Count)
        End While

        'Stop the inactivity timer
        If InactivityTimer IsNot Nothing Then
            InactivityTimer.Change(-1, -1)
            InactivityTimer.Dispose()
            InactivityTimer = Nothing
        End If

        ' Close the listener socket
        TCPListener.Close()
        TCPListener = Nothing
    End Sub

    ''' <summary>
    ''' Identifies and handles a faulted connection method.
    ''' </summary>
    Public Sub HandleFaultedConnection(ByVal FaultedConnection As IMTCPConnection) Implements IMTCPServer.HandleFaultedConnection
        SyncLock Connections
            Dim Disposition As String
            If FaultedConnection.Socket IsNot Nothing Then
                Disposition = FaultedConnection.Socket.RemoteEndPoint.ToString()
                FaultedConnection.Close()
                Connections.Remove(FaultedConnection)
                ConnectionStatusChanged(FaultedConnection, ConnectionStatus.OnError)
                FaultedConnection = Nothing
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - Connection from " & Disposition & " closed. Total Connections: " & Connections.Count)
            Else
                Disposition = "Unknown"
                FaultedConnection.Close()
                Connections.Remove(FaultedConnection)
                FaultedConnection = Nothing
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - Connection from " & Disposition & " closed. Total Connections: " & Connections.Count)
            End If
        End SyncLock

    End Sub

#End Region


#Region "Private Functions"

    ''' <summary>
    ''' Fired when a new connection comes in.
    ''' </summary>
    Private Sub AcceptCallback(ByVal ar As System.IAsyncResult)

        Dim ListenerSocket As System.Net.Sockets.Socket = Nothing
        Dim DeviceSocket As System.Net.Sockets.Socket = Nothing

        Try

            ' Get the listener socket from the AYSNC structure.
            ListenerSocket = TryCast(ar.AsyncState, Net.Sockets.Socket)

            ' End the existing accept and establish the device connection. Note that the handleclientdata handlers are attached to 
            ' this socket variable. 
            DeviceSocket = ListenerSocket.EndAccept(ar)

            ' Check if we have reached our max device connection limit. If not create a new connection. Note that if max is reached this connection will go out of scope quickly and be cleaned up automatically
            If Connections.Count < MaxConnections Then
                ' The next call is needed to turn on the tcp keepalive which is by default disabled in operating systems.
                DeviceSocket.IOControl(Net.Sockets.IOControlCode.KeepAliveValues, GetKeepAliveBytes(5 * 1000, 1 * 1000), Nothing)

                ' Create a new MyTCPConnection class that will be used to associate a single connection with its corresponding network device. 
                Dim newConnection As MTCPConnection = Nothing

                If DefaultParsingFunction IsNot Nothing Then
                    newConnection = New MTCPConnection(1024, DeviceSocket, DefaultParsingFunction) 'Connect and begin using custom parsing
                ElseIf DefaultParsingDelimiters IsNot Nothing Then
                    newConnection = New MTCPConnection(1024, DeviceSocket, DefaultParsingDelimiters) 'Connect and begin using custom parsing
                Else
                    newConnection = New MTCPConnection(1024, DeviceSocket) 'Connect and begin returning raw data.
                End If

                ' We now have a full network connection. Run these processes to make sure it stays alive and processes data.
                AddHandler newConnection.ConnectionFaulted, AddressOf HandleFaultedConnection
                AddHandler newConnection.NewDataReceived, AddressOf NewDataReceived
                AddHandler newConnection.RawDatareceived, AddressOf RawDataReceived

                newConnection.StartReceivingData()

                'Add the new connection to the servers connection collection
                SyncLock Connections
                    Connections.Add(newConnection)
                End SyncLock

                ' Put a new accept to the listen socket since we moved on for the next connection as soon as possible. This is here because if this code fails the connection is simply dropped which is OK in most cases.
                TCPListener.BeginAccept(AddressOf AcceptCallback, TCPListener)

                ' The following writes info about this new connection to the console
                Dim tokens() As String = Split(ListenerSocket.LocalEndPoint.ToString(), ":")
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - New connection received on port " & tokens(1) & " from " & DeviceSocket.RemoteEndPoint.ToString() & ". Total Connections: " & Connections.Count)
                ConnectionStatusChanged(newConnection, ConnectionStatus.Connected)
            Else
                ' Since we have maxed out, disconnect the client
                DeviceSocket.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - New connection rejected on " & ListenerSocket.LocalEndPoint.ToString() & " from " & DeviceSocket.RemoteEndPoint.ToString() & ". Max connections reached. Total Connections: " & Connections.Count)
                DeviceSocket.Close()
                DeviceSocket = Nothing

                ' Put a new accept to the listen socket so later connections are still accepted.
                TCPListener.BeginAccept(AddressOf AcceptCallback, TCPListener)
            End If


        Catch ex As Exception

            ' Close the connection socket if it was successfully opened
            Try
                If Not DeviceSocket Is Nothing Then
                    If DeviceSocket.Connected Then
                        DeviceSocket.Shutdown(Net.Sockets.SocketShutdown.Both)
                    End If
                    DeviceSocket.Close()
                    DeviceSocket = Nothing
                End If

                ' This is a good catch-all exception. The main reason for an exception here is that the Listener is closed.
                ' A more complete error trap would prevent this, but this is plenty good and should just about never happen.
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - An error occured while accepting a socket connection.")

                If TCPListener IsNot Nothing Then
                    ' Put a new accept to the listen socket since we moved on for the next connection as soon as possible. This is here because if this code fails the connection is simply dropped which is OK in most cases.
                    TCPListener.BeginAccept(AddressOf AcceptCallback, TCPListener)
                Else
                    Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - ERROR!!! The TCPListener is no longer active..")
                End If
            Catch ex_inner As Exception
                Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - ERROR!!! The TCPListener is no longer active..")
            End Try

        End Try


    End Sub

    Private Sub InactivityTimerElapsed(ByVal State As Object)
        Try



            SyncLock Connections

                'Find out if any have expired. Add an expired list for more than the allowed seconds.
                Dim TCPConnectionsToClose As New List(Of IMTCPConnection)

                For Each aConnection In Connections

                    If DateDiff(DateInterval.Second, aConnection.LastDataReceiptEpoch, Now.ToUniversalTime) > InactivitySecondsAllowed Then
                        TCPConnectionsToClose.Add(aConnection)
                        Try
                            Dim SocketInfo As String = aConnection.Socket.RemoteEndPoint.ToString()
                            Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - Connection from " & SocketInfo & " detected as inactive. It will now be closed.")
                        Catch exInfo As Exception
                            Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - An inactive connection was detected. It will now be closed. " & exInfo.Message)
                        End Try
                    End If

                Next

                'Close those with expired last receive date.
                While TCPConnectionsToClose.Count > 0
                    Try
                        HandleFaultedConnection(TCPConnectionsToClose(0))
                    Catch exClose As Exception
                        Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - An error occured while closing an inactive connection: " & exClose.Message)
                    End Try
                    TCPConnectionsToClose.Remove(TCPConnectionsToClose(0))

                End While

            End SyncLock


        Catch ex As Exception
            Console.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " - An error occured while checking for inactive connections: " & ex.Message)
        End Try


    End Sub
#End Region

#Region "Support Functions"

    ' Builds the byte array to set the keep alive values in the socket
    Protected Function GetKeepAliveBytes(ByVal KeepAliveInterval As Integer, ByVal KeepAliveWaitPeriod As Integer) As Byte()

        Dim KeepAliveBytes(0 To 3) As Byte

        If KeepAliveInterval > 0 Then
            KeepAliveBytes = BitConverter.GetBytes(Convert.ToUInt32(1))
        Else
            KeepAliveBytes = BitConverter.GetBytes(Convert.ToUInt32(0))
        End If

        Dim timeIntervalValue() As Byte = BitConverter.GetBytes(Convert.ToUInt32(KeepAliveInterval))
        Dim waitTimeValue() As Byte = BitConverter.GetBytes(Convert.ToUInt32(KeepAliveWaitPeriod))

        Dim keepAlive(0 To 11) As Byte
        Array.Copy(KeepAliveBytes, 0, keepAlive, 0, 4)
        Array.Copy(timeIntervalValue, 0, keepAlive, 4, 4)
        Array.Copy(waitTimeValue, 0, keepAlive, 8, 4)
        Return keepAlive

    End Function

#End Region

    ''' <summary>
    ''' Provides notification of connection status changes to the parent server "application"
    ''' </summary>
    Protected MustOverride Sub ConnectionStatusChanged(ByVal ChangedConnection As IMTCPConnection, ByVal NewStatus As ConnectionStatus)

    ''' <summary>
    ''' Provides notification of new data received for the specific connection to the parent server "application"
    ''' </summary>
    Protected MustOverride Sub NewDataReceived(ByVal ReceivedByConnection As IMTCPConnection, ByVal NewReceivedData() As Byte)

End Class
End Namespace
