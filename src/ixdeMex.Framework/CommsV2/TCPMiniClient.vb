Imports System.Net.Sockets
Imports System.Net

Namespace CommsV2

''' <summary>
''' Connects with a blocking call and then reads asynchronously. Any receive or send failure closes
''' the socket and sets OnError. This class does not reconnect by itself.
''' </summary>
Public Class TCPMiniClient
    Implements IConnection

    ' Status events
    Public Event StatusChanged(ByVal sender As ixdeMex.Framework.CommsV2.IConnection, ByVal NewStatus As ixdeMex.Framework.CommsV2.ConnectionStatus) Implements ixdeMex.Framework.CommsV2.IConnection.StatusChanged
    ' Data Receive Events
    Public Event NewDataReceived(ByVal sender As ixdeMex.Framework.CommsV2.IConnection, ByVal Data() As Byte) Implements ixdeMex.Framework.CommsV2.IConnection.NewDataReceived
    Public Event RawDataReceived(ByVal sender As ixdeMex.Framework.CommsV2.IConnection, ByVal Data() As Byte) Implements ixdeMex.Framework.CommsV2.IConnection.RawDataReceived

    Public Property ActiveCustomSentenceSearch As ixdeMex.Framework.CommsV2.Parsing.CustomSencenceSearch Implements ixdeMex.Framework.CommsV2.IConnection.ActiveCustomSentenceSearch

    ' Defines the start and end characters / bytes of the incoming serial data
    Public Property MessageDelimiters As ComDelimiters Implements IConnection.MessageDelimiters

    Public Property Status As ConnectionStatus
        Get
            Return _Status
        End Get
        Private Set(value As ConnectionStatus)
            ' Every assignment raises StatusChanged, even when the value is unchanged. It runs on
            ' whichever thread sets it, often a socket callback thread.
            _Status = value
            RaiseEvent StatusChanged(Me, _Status)
        End Set
    End Property
    Private _Status As ConnectionStatus = ConnectionStatus.NotStarted

#Region "Connection Settings"

    ' TCP Specific Connection Details
    Public ReadOnly Property FriendlyName As String Implements ixdeMex.Framework.CommsV2.IConnection.FriendlyName
        Get
            Return "TCP Mini Client"
        End Get
    End Property

    Public ReadOnly Property SettingsTypeName As String Implements ixdeMex.Framework.CommsV2.IConnection.SettingsTypeName
        Get
            Return GetType(TCPClientSettings).FullName
        End Get
    End Property

    Public ReadOnly Property SerializedSettings As String Implements ixdeMex.Framework.CommsV2.IConnection.SerializedSettings
        Get
            ' Only host and port are saved, so ConnectSynchronously and ProxyServer always
            ' serialize with their defaults.
            Return New TCPClientSettings With {.RemoteHost = RemoteHost, .RemotePort = RemotePort}.Serialize
        End Get
    End Property
#End Region

#Region "TCP Client Operation"
    ' Used for TCP Connections
    Private ActiveSocket As Socket = Nothing
    Public Property RemoteHost As String
    Public Property RemotePort As Integer
    ''' <summary>
    ''' VB arrays are declared by upper bound, so this holds 8193 bytes.
    ''' </summary>
    Private ReceiveBuffer(8192) As Byte
    Private Property UnusedBuffer As New List(Of Byte)
    Private Property IsShutdown As Boolean = True


    Public ReadOnly Property IPAddress() As String Implements IConnection.IPAddress
        Get
            Try
                ' If a socket is created, and if it has a remote endpoint set
                If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                    ' Cast the endpoint to an IPEndPoint object
                    Dim RemoteEnd As IPEndPoint
                    RemoteEnd = TryCast(ActiveSocket.RemoteEndPoint, IPEndPoint)
                    If RemoteEnd IsNot Nothing Then
                        Return RemoteEnd.Address.ToString
                    Else
                        ' If casting unsuccessfuly, return a blank string
                        Return ""
                    End If
                Else
                    ' If a socket has not yet been created, return a blank string
                    Return ""
                End If
            Catch ex As Exception
                ' If the socket has been or is currently being closed, return a blank string
                Return ""
            End Try
        End Get
    End Property

    Private ReadOnly Property RemoteEndPoint As IPEndPoint
        Get
            ' Resolved once and cached. Changing RemoteHost or RemotePort has no effect until
            ' Shutdown clears the cache. Only an IPv4 address is taken, matching the InterNetwork
            ' socket. A host with none gives a Nothing address, and New IPEndPoint then throws.
            If _RemoteEndPoint Is Nothing Then
                ' Lookup and get the remote IP address of the server
                Dim objIPAddresses As IPAddress() = System.Net.Dns.GetHostAddresses(RemoteHost)
                ' Extract the IPv4 IP Address
                Dim objRemoteIP = (From p In objIPAddresses Where p.AddressFamily = AddressFamily.InterNetwork).FirstOrDefault
                ' Create the remote endpoint
                _RemoteEndPoint = New IPEndPoint(objRemoteIP, RemotePort)

            End If

            Return _RemoteEndPoint

        End Get
    End Property
    Private _RemoteEndPoint As IPEndPoint = Nothing


    ''' <summary>
    ''' IsShutdown is cleared before the host check, so a failed Start leaves it False with no
    ''' socket. Send still exits because ActiveSocket is Nothing.
    ''' </summary>
    Public Sub Start() Implements IConnection.Start

        ' Set IsShutdown to false in order to allow operations
        IsShutdown = False

        ' Set the active custom sentence search method
        If MessageDelimiters IsNot Nothing Then
            ' Whenever MessageDelimiters is set, this overwrites any search the caller assigned.
            ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence
        End If


        ' Check that a remote host is set ..
        If String.IsNullOrEmpty(RemoteHost) OrElse RemotePort = 0 Then
            Throw New Exception("You can not start the TCP Client without first setting a valid remote host and remote port.")
        End If

        ' Create a new socket
        Dim NewSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        ' Blocks the calling thread until connected. A failure throws out of Start.
        Try
            NewSocket.Connect(RemoteEndPoint)
        Catch
            NewSocket.Close()
            Throw
        End Try
        ' ActiveSocket is assigned before StatusChanged fires, so handlers can Send and read IPAddress.
        ActiveSocket = NewSocket
        Status = ConnectionStatus.Connected

        ' Start listening for data ASAP 
        NewSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, NewSocket)

    End Sub

    Public Sub Shutdown() Implements IConnection.Shutdown
        ' Set IsShutdown to true in order to ensure receive operations do not attempt any further calls
        IsShutdown = True

        ' Shutdown Cleanly
        ShutdownBadSocket(ActiveSocket, 0, False)
        ' No pause and no OnError here. Closed is raised only after the socket has been closed.
        Status = ConnectionStatus.Closed
        ' Forces a fresh DNS lookup on the next Start.
        _RemoteEndPoint = Nothing
    End Sub

    Public Sub Send(BytesToSend() As Byte) Implements IConnection.Send
        ' Exit if shutdown occurred on another thread
        If IsShutdown Or ActiveSocket Is Nothing Then Exit Sub

        Try
            ' Completion is checked in SendCallback. Here only a failure to begin the send is
            ' caught, and that also blocks this caller for 5 seconds.
            If BytesToSend.Length = 0 Then Exit Sub
            ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, ActiveSocket)
        Catch ex As Exception
            ' Instruct this socket to shutdown and wait a favourite 5 seconds to restart
            ShutdownBadSocket(ActiveSocket, 5000, True)
        End Try
    End Sub

    Public Sub Send(StringToSend As String) Implements IConnection.Send
        ' Encoding.ASCII turns characters outside 0 to 127 into "?".
        Me.Send(System.Text.Encoding.ASCII.GetBytes(StringToSend))
    End Sub

    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        ' Exit if shutdown occurred on another thread
        If IsShutdown Then Exit Sub

        ' Create objects
        Dim objSocket As Socket = Nothing
        ' EndReceive returning 0 means the remote side closed the connection. Exceptions thrown by
        ' NewDataReceived or RawDataReceived handlers also land in this Catch and close the
        ' socket.
        Try
            ' Extract the monitoring socket
            objSocket = CType(ar.AsyncState, Socket)
            ' Find the number of bytes that have been received
            Dim intBytesReceived As Integer = objSocket.EndReceive(ar)
            ' Exit if no data is avaialble
            If intBytesReceived = 0 Then
                ' Instruct this socket to shutdown and wait a favourite 5 seconds to restart
                ShutdownBadSocket(objSocket, 5000, True)
            Else
                ' Extract the bytes
                Dim NewBytes(intBytesReceived - 1) As Byte
                ' Copied out because the next receive reuses ReceiveBuffer. Receives after the
                ' first fill only its first 1024 bytes.
                Array.Copy(ReceiveBuffer, 0, NewBytes, 0, intBytesReceived)
                ' Process the new incomming data
                ProcessNewData(NewBytes)
                ' Raise the raw bytes received event
                RaiseEvent RawDataReceived(Me, NewBytes)


                ' Start reveiving more data
                ActiveSocket.BeginReceive(ReceiveBuffer, 0, 1024, SocketFlags.None, AddressOf ReceiveCallback, ActiveSocket)
            End If

        Catch ex As Exception
            ' Instruct this socket to shutdown and wait a favourite 5 seconds to restart
            ShutdownBadSocket(objSocket, 5000, True)
        End Try

    End Sub

    Private Sub SendCallback(ByVal ar As IAsyncResult)

        ' Exit if shutdown occurred on another thread
        If IsShutdown Then Exit Sub

        Dim objSocket As Socket = Nothing
        Try
            ' Extract the sending socket
            objSocket = CType(ar.AsyncState, Socket)
            ' Complete the asynchronous send operation
            Dim intSentNumOfBytes = objSocket.EndSend(ar)
            ' Ensure the send operation is successful
            If intSentNumOfBytes = 0 Then
                ' Instruct this socket to shutdown and wait a favourite 5 seconds to restart
                ShutdownBadSocket(objSocket, 5000, True)
            End If

        Catch ex As Exception
            ' Instruct this socket to shutdown and wait a favourite 5 seconds to restart
            ShutdownBadSocket(objSocket, 5000, True)
        End Try

    End Sub

    ''' <summary>
    ''' ActiveSocket is cleared before closing, so concurrent Send calls exit. The Sleep runs on the
    ''' caller's thread and blocks a callback or Send caller for PausePeriod ms.
    ''' </summary>
    Private Sub ShutdownBadSocket(ByVal BadSocket As Socket, Optional ByVal PausePeriod As Integer = 5000, Optional ByVal SignalError As Boolean = True)
        ' Display error on GUI
        If SignalError Then
            Status = ConnectionStatus.OnError
        End If
        ' Remove faulty socket from list
        ActiveSocket = Nothing

        ' Shutdown the faulty socket
        If BadSocket IsNot Nothing Then
            ' Socket.Shutdown throws on a socket that is not connected.
            If BadSocket.Connected Then BadSocket.Shutdown(SocketShutdown.Both)
            BadSocket.Close()
            BadSocket.Dispose()
        End If
        Threading.Thread.Sleep(PausePeriod)

    End Sub

    ''' <summary>
    ''' With no search set, each received chunk is raised as one message with no buffering. With a
    ''' search but no delimiters, the search runs on every chunk.
    ''' </summary>
    Private Sub ProcessNewData(ByVal NewBytes() As Byte)
        If ActiveCustomSentenceSearch IsNot Nothing Then

            ' Add new bytes to the buffer
            UnusedBuffer.AddRange(NewBytes)

            ' Start and End Chars
            If MessageDelimiters IsNot Nothing Then

                ' Check if a full sentence has been received
                Dim FullStringReceived As Boolean = False
                Dim intIndex As Integer = 0
                intIndex = NewBytes.Length - 1
                While intIndex >= 0
                    ' Only the new chunk is scanned. With EndBytes {13, 10}, a chunk ending 13, 10
                    ' matches. A chunk ending in a lone 13 followed by a chunk starting with 10
                    ' also matches, through index 0. A single end byte matches wherever it occurs.
                    If NewBytes(intIndex) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                        If intIndex >= 1 AndAlso (MessageDelimiters.EndBytes.Length = 1 OrElse NewBytes(intIndex - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2)) Then
                            FullStringReceived = True
                        ElseIf intIndex = 0 Then
                            FullStringReceived = True
                        End If
                    End If
                    intIndex -= 1
                End While

                ' Until a terminator arrives, bytes only accumulate in UnusedBuffer. If the search
                ' returns Nothing, the whole buffer is kept.
                If FullStringReceived = True Then
                    ' Process through the Buffer
                    Dim FoundData = ActiveCustomSentenceSearch(UnusedBuffer)
                    ' If data has been found
                    If FoundData IsNot Nothing Then
                        ' Return the found sentences
                        For Each objBytes In FoundData.FoundStrings
                            RaiseEvent NewDataReceived(Me, objBytes)
                        Next

                        ' Record the remaining partial sentences
                        UnusedBuffer = FoundData.RemainingBuffer
                        Exit Sub

                    End If
                End If

            Else

                ' Process through the Buffer
                Dim FoundData = ActiveCustomSentenceSearch(UnusedBuffer)
                ' If data has been found
                If FoundData IsNot Nothing Then
                    ' Return the found sentences
                    For Each objBytes In FoundData.FoundStrings
                        RaiseEvent NewDataReceived(Me, objBytes)
                    Next

                    ' Record the remaining partial sentences
                    UnusedBuffer = FoundData.RemainingBuffer
                    Exit Sub

                End If

            End If

        Else

            RaiseEvent NewDataReceived(Me, NewBytes)

        End If

    End Sub

    Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function
#End Region

End Class

End Namespace
