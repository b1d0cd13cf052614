Imports System.Reactive.Linq
Imports System.Threading
Imports System.Threading.Thread
Imports System.Net
Imports System.Net.Sockets
Imports ixdeMex.Framework.Comms.Connection
Imports System.Collections.Generic
Public Class TCPServer

    Implements IConnection

#Region " Custom Events "

    'Note, it's best practice to watch and respond to the OnStatusChanged event rather than subscribing to the OnFatalError event
    Event RawDataReceived As IConnection.RawDataReceivedEventHandler Implements IConnection.RawDataReceived
    Event NewDataReceived As IConnection.NewDataReceivedEventHandler Implements IConnection.NewDataReceived
    Event StatusChanged As IConnection.StatusChangedEventHandler Implements IConnection.StatusChanged
    Event NewConnectionReceived(RemoteEndPoint As IPEndPoint)
    Event NewConnectionRejected(RemoteEndPoint As IPEndPoint, Reason As String)
    Event FatalErrorOccured(Message As String)

#End Region

#Region " Properties "

    Public Property ActiveCustomSentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData) Implements IConnection.ActiveCustomSentenceSearch

    Private _MessageDelimiters As ComDelimiters = Nothing
    Public Property MessageDelimiters As ComDelimiters Implements IConnection.MessageDelimiters
        Get
            Return Me._MessageDelimiters
        End Get
        Set(value As ComDelimiters)
            If value IsNot Nothing Then
                'set custom sentence search to our simple sentence parser based on the encapsulation strings provided.
                Me.ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence

            ElseIf Me.ActiveCustomSentenceSearch IsNot Nothing AndAlso Me.ActiveCustomSentenceSearch.Equals(New Func(Of List(Of Byte), BufferSearchReturnData)(AddressOf ParseSimpleSentence)) Then
                'the simple sentence parser needs delimiters, so stop using it when they are cleared
                Me.ActiveCustomSentenceSearch = Nothing
            End If
            Me._MessageDelimiters = value
        End Set
    End Property

    'this allows us to raise a change events when this happens
    Private _Status As ConnectionStatus = ConnectionStatus.NotStarted
    Public Property Status() As ConnectionStatus
        Get
            Return Me._Status
        End Get
        Set(value As ConnectionStatus)
            Me._Status = value
            RaiseEvent StatusChanged(Me, Me._Status)
        End Set
    End Property

    Public Property ListenPort As Integer = 0

    Public ReadOnly Property RemoteHost As System.Net.IPAddress
        Get
            If ActiveSocket IsNot Nothing Then
                Dim RemoteEndPoint As System.Net.IPEndPoint = ActiveSocket.RemoteEndPoint
                Return RemoteEndPoint.Address
            Else
                Return Nothing
            End If
        End Get
    End Property

    'If there is no new data within this many seconds (ideally done with events, but we can poll as well) 
    'the connection will be deemed invalid and we'll accept a new connect from any device, hopefully the true primary
    Public Property InactivityCutoff As Long = 60
    Public Property InactivityTimerActive As Boolean = False 'off by default - no need to have something nagging at it
    Private InactivityTimer As System.Threading.Timer = Nothing

    'this will hold open our socket to the unit
    'if nothing (and the connection is lost), we should just diregard anything anywhere
    'otherwise, it should only accept data packets from the known groundstation (we just won't read from other ports)
    'this should be note that it is fully closed and disposed (i.e. null)
    Private ActiveSocket As Socket = Nothing
    Private LastDataEpoch As Date = Date.Now
    Private ReceiveBuffer As Byte() = New Byte(8192 - 1) {}
    Private Property UnusedBuffer As New List(Of Byte)
    Private Property IsShutdown As Boolean = True

    ' Bind socket to the localEndPoint and listen for incoming connections  
    ' This should be created on start, and referenced on shutdown (if it exists, we should close it)
    Private Listener As Socket = Nothing


    Public ReadOnly Property IPAddress As String Implements IConnection.IPAddress
        Get
            Try
                If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                    Dim IPEPRemote As IPEndPoint = TryCast(ActiveSocket.RemoteEndPoint, IPEndPoint) 'get remote IPEP
                    If IPEPRemote IsNot Nothing Then
                        Return IPEPRemote.Address.ToString
                    End If
                End If
            Catch ex As Exception
            End Try
            Return ""
        End Get
    End Property

#End Region

#Region " Interface Methods "

    Public Sub Start() Implements IConnection.Start

        Me.IsShutdown = False

        'throw exception and stop the start if the listening port is not set
        If Me.ListenPort = 0 Then
            Throw New Exception("You can not start the TCP Server without first setting a valid listen port.")
        End If

        'Create a new listening socket on the port provided.
        If Listener Is Nothing Then

            ' Create a TCP/IP socket.  
            Listener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            ' Can't bind to 127.0.0.1 as what we get (OS launched based on OS) will be sent 
            'instead, use System.Net.IPAddress.Any
            Try
                Listener.Bind(New IPEndPoint(System.Net.IPAddress.Any, Me.ListenPort))
            Catch
                Listener.Close()
                Listener = Nothing
                Throw
            End Try
        Else
            'if the old listener was not closed, then we're attempting to enture an unsupported state, throw an exception here.
            Throw New Exception("A TCPServer can only be started once. Dispose of the old server and create a new one.")
        End If

        ' Our maximum number of connection requests is 5 for simplicity 
        Listener.Listen(5)

        ' Start an asynchronous socket to listen for connections.  
        Listener.BeginAccept(
            New AsyncCallback(AddressOf AcceptCallback),
            Nothing)

        'the server should now be listening
        Me.Status = ConnectionStatus.Listening

        'create inactivity time that will periodically check last known time of client activity
        'and closes current connection so another one can open (only check at the provided interval)
        InactivityTimer = New Threading.Timer(AddressOf InactivityTimerElapsed, Nothing, 5000, 5000)

    End Sub

    Public Sub Shutdown() Implements IConnection.Shutdown

        ' Signal the AccecptCallback function that we're shutting down
        Me.IsShutdown = True

        If ActiveSocket IsNot Nothing Then

            If ActiveSocket.Connected Then
                'Shutdown actively closes  
                ActiveSocket.Shutdown(SocketShutdown.Both)
            End If

            ActiveSocket.Close()
            ActiveSocket.Dispose()

            'this also allows us to create a new listener in the event of a fatal error
            ActiveSocket = Nothing
        End If

        'close old listener if we know of one
        If Listener IsNot Nothing Then
            Listener.Close()
            Listener.Dispose()
            Listener = Nothing

            'and close the inactivity timer (if ti exists)
            If InactivityTimer IsNot Nothing Then
                InactivityTimer.Dispose()
                InactivityTimer = Nothing
            End If

        End If

        'report the closed status
        Me.Status = ConnectionStatus.Closed

    End Sub

    Public Sub Send(BytesToSend() As Byte) Implements IConnection.Send
        Try
            If ActiveSocket IsNot Nothing Then
                'send the information if we have something (if not we dont need to fire anything)
                ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCallback), ActiveSocket)
            End If
        Catch ex As Exception

            'set the status as OnError
            Me.Status = ConnectionStatus.OnError

            'close and dispose of the socket
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected Then
                    'Shutdown actively closes  
                    ActiveSocket.Shutdown(SocketShutdown.Both)
                End If

                ActiveSocket.Close()
                ActiveSocket.Dispose()
                ActiveSocket = Nothing
            End If

            'the accept re-armed in AcceptCallback stays pending, keeping the server listening
            Me.Status = ConnectionStatus.Listening
        End Try
    End Sub

#End Region

#Region " Async Methods "

    Private Sub AcceptCallback(ByVal ar As IAsyncResult)

        'update last know receipt for inactivity timer
        LastDataReceiptEpoch = Date.Now.ToUniversalTime

        If Not Me.IsShutdown Then

            ' Get the socket that handles the client request.  
            Dim NewSocket As Socket = Nothing

            Try
                NewSocket = Listener.EndAccept(ar)

                'Enable Keep-aliece
                'Microsoft specifically states to send in little-endian byte arrays, regardless of CPU for compatibility
                'see here: https://msdn.microsoft.com/en-us/library/system.net.sockets.socket.iocontrol(v=vs.110).aspx
                'see bytes: https://msdn.microsoft.com/en-us/library/windows/desktop/dd877220(v=vs.85).aspx
                'note, the first 4 bytes is the TimeOutInMS, the next 4 bytes is the InActiveBeforeSendingKeepAlive
                'https://www.wireshark.org/docs/wsug_html_chunked/ChAdvTCPAnalysis.html
                NewSocket.IOControl(IOControlCode.KeepAliveValues, GetKeepAliveBytes(5000, 1000), Nothing)   ' Windows timeout with 2 pings separated by 1000ms (set to 10000ms of no response)


                'If there is no active (i.e. nothing, closed and properly disposed socket) then start fielding connections
                'otherwise, just hang up on the poor guy.
                If ActiveSocket Is Nothing Then

                    'fire in the data received event
                    Me.ActiveSocket = NewSocket
                    NewSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, 0, New AsyncCallback(AddressOf ReceiveCallback), NewSocket)

                    'alert our users
                    RaiseEvent NewConnectionReceived(ActiveSocket.RemoteEndPoint)

                    'update the status
                    Me.Status = ConnectionStatus.Connected

                Else
                    'remember who called before the socket is closed
                    Dim RejectedEndPoint As IPEndPoint = NewSocket.RemoteEndPoint

                    'log that we've refused an incoming external connection and shut it down.
                    If NewSocket.Connected Then
                        'Shutdown . Assuming ID is not [], None or Send (which generally is a poorly programmed GSM sending data)
                        NewSocket.Shutdown(SocketShutdown.Both)
                    End If

                    NewSocket.Close()
                    NewSocket.Dispose()

                    'alert our users
                    RaiseEvent NewConnectionRejected(RejectedEndPoint, "A connection is already active with: " & ActiveSocket.RemoteEndPoint.ToString)

                End If

                ' Keep conected for any additional clients
                Listener.BeginAccept(New AsyncCallback(AddressOf AcceptCallback), Nothing)

            Catch ex As Exception

                'set the status as OnError
                Me.Status = ConnectionStatus.OnError

                'close and dispose of the socket
                If Me.ActiveSocket Is NewSocket Then Me.ActiveSocket = Nothing
                If NewSocket IsNot Nothing Then
                    If NewSocket.Connected Then
                        Try
                            'Shutdown actively closes  
                            NewSocket.Shutdown(SocketShutdown.Both)
                        Catch ex2 As Exception
                            'Ignore errors with closing
                        End Try
                    End If

                    NewSocket.Close()
                    NewSocket.Dispose()
                End If

                'and immediatley retry to connect, keeping the connection open
                Me.Status = ConnectionStatus.Listening
                Listener.BeginAccept(
                    New AsyncCallback(AddressOf AcceptCallback),
                    Nothing)

            End Try
        End If
    End Sub
    Private Sub SendCallback(ByVal ar As IAsyncResult)

        'update last know receipt for inactivity timer
        LastDataReceiptEpoch = Date.Now.ToUniversalTime

        If Not Me.IsShutdown Then

            ' Get the socket that handles the client request.  
            Dim NewSocket As Socket = Nothing

            Try
                'get the socket that sent the message
                If ar.AsyncState IsNot Nothing Then
                    ' Retrieve the socket from the state object.  
                    NewSocket = CType(ar.AsyncState, Socket)
                Else
                    Throw New Exception("Error: The initiating socket was missing.")
                End If

                NewSocket.EndSend(ar)

            Catch ex As Exception

                'set the status as OnError
                Me.Status = ConnectionStatus.OnError

                'close and dispose of the socket
                If Me.ActiveSocket Is NewSocket Then Me.ActiveSocket = Nothing
                If NewSocket IsNot Nothing Then
                    If NewSocket.Connected Then
                        Try
                            'Shutdown actively closes  
                            NewSocket.Shutdown(SocketShutdown.Both)
                        Catch ex2 As Exception
                            'Ignore errors with closing
                        End Try
                    End If

                    NewSocket.Close()
                    NewSocket.Dispose()
                End If

                'the accept re-armed in AcceptCallback stays pending, keeping the server listening
                Me.Status = ConnectionStatus.Listening

            End Try
        End If
    End Sub
    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)

        'update last know receipt for inactivity timer
        LastDataReceiptEpoch = Date.Now.ToUniversalTime

        If Not Me.IsShutdown Then

            'get the socket that sent the message
            Dim NewSocket As Socket = Nothing

            Try
                If ar.AsyncState IsNot Nothing Then
                    ' Retrieve the socket from the state object.  
                    NewSocket = CType(ar.AsyncState, Socket)
                Else
                    Throw New Exception("Error: The initiating socket was missing.")
                End If

                Dim BytesRead As Integer = NewSocket.EndReceive(ar)

                If BytesRead = 0 Then
                    ' Connection has been closed
                    If Me.ActiveSocket Is NewSocket Then Me.ActiveSocket = Nothing
                    'close and dispose of the socket
                    If NewSocket IsNot Nothing Then
                        If NewSocket.Connected Then
                            'Shutdown actively closes  
                            NewSocket.Shutdown(SocketShutdown.Both)
                        End If
                        NewSocket.Close()
                        NewSocket.Dispose()
                    End If

                    'the accept re-armed in AcceptCallback stays pending, keeping the server listening
                    Me.Status = ConnectionStatus.Listening

                Else
                    'assign the last know time a message of some kind (change doesn't matter) occured on the socket
                    Me.LastDataEpoch = Date.Now

                    'copy the received bytes from the receive buffer to a new buffer for forwarding to the user
                    Dim NewBufferForUser(BytesRead - 1) As Byte
                    Array.Copy(Me.ReceiveBuffer, 0, NewBufferForUser, 0, BytesRead)

                    ProcessNewData(NewBufferForUser)

                    'raised bytes received event
                    RaiseEvent RawDataReceived(Me, NewBufferForUser)

                    ' Get the rest of the data.  
                    NewSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, 0, New AsyncCallback(AddressOf ReceiveCallback), NewSocket)
                End If

            Catch ex As Exception
                'fire in the error event
                Me.Status = ConnectionStatus.OnError

                'close and dispose of the socket
                If Me.ActiveSocket Is NewSocket Then Me.ActiveSocket = Nothing
                If NewSocket IsNot Nothing Then
                    If NewSocket.Connected Then
                        Try
                            'Shutdown actively closes  
                            NewSocket.Shutdown(SocketShutdown.Both)
                        Catch ex2 As Exception
                            'Ignore errors with closing
                        End Try
                    End If

                    NewSocket.Close()
                    NewSocket.Dispose()
                End If

                'the accept re-armed in AcceptCallback stays pending, keeping the server listening
                Me.Status = ConnectionStatus.Listening

            End Try
        End If
    End Sub

#End Region

#Region " Inactivity Timer "
    Private Property LastDataReceiptEpoch As Date = Date.Now.ToUniversalTime
    Private Sub InactivityTimerElapsed(state As Object)


        'compare current epoch to to last know good epoch and trigger inactivty
        If InactivityTimerActive Then

            'disable the timer while this thing runs
            Dim ThisTimer As System.Threading.Timer = InactivityTimer
            Try
                If ThisTimer IsNot Nothing Then ThisTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            Catch ex As ObjectDisposedException
                Return
            End Try

            Try

                Dim ThisEpoch As Date = Nothing
                Dim EpochDelta As TimeSpan = Nothing
                ThisEpoch = Date.Now.ToUniversalTime


                'determine how long it has been since we've last had data
                EpochDelta = ThisEpoch.Subtract(Me.LastDataReceiptEpoch)

                'if the last epoch was longer ago than allowed....
                If CLng(Fix(EpochDelta.TotalSeconds)) > Me.InactivityCutoff Then

                    'tell it to shut off and see if anything is listening again
                    Me.Status = ConnectionStatus.Closed

                    'kill off the existing socket in an extremely heavy handed way
                    If ActiveSocket IsNot Nothing Then

                        If ActiveSocket.Connected Then
                            'Shutdown actively closes  
                            ActiveSocket.Shutdown(SocketShutdown.Both)
                        End If

                        ActiveSocket.Close()
                        ActiveSocket.Dispose()

                        'this also allows us to create a new listener in the event of a fatal error
                        ActiveSocket = Nothing
                    End If

                    'the accept re-armed in AcceptCallback stays pending, keeping the server listening
                    Me.Status = ConnectionStatus.Listening
                    'restart the inactivity count so this check waits for a full cutoff again
                    Me.LastDataReceiptEpoch = ThisEpoch

                End If
            Catch ex As Exception
                'log here and move on
            End Try

            'and re-enable the timer
            Try
                If ThisTimer IsNot Nothing Then ThisTimer.Change(5000, 5000)
            Catch ex As ObjectDisposedException
            End Try

        End If

    End Sub
#End Region

#Region " Keep-Alive Helper Function "
    Protected Function GetKeepAliveBytes(ByVal KeepAliveInterval As Integer, ByVal KeepAliveWaitPeriod As Integer) As Byte()

        'populate the bytes as little Endian, regardless of actual CPU
        'see here: https://msdn.microsoft.com/en-us/library/system.net.sockets.socket.iocontrol(v=vs.110).aspx
        'see bytes: https://msdn.microsoft.com/en-us/library/windows/desktop/dd877220(v=vs.85).aspx
        'note, the first 4 bytes is the TimeOutInMS, the next 4 bytes is the InActiveBeforeSendingKeepAlive

        'so the Keep-Alive timer can be set in milliseconds up to numerous years. There is however no way to set the timer down to the second level, which means that 
        'we have to try and see if it's a decent wait if there are 1000ms timers with a 1000ms wait after they are inactive to establish connectivity watch dog
        'https://www.wireshark.org/docs/wsug_html_chunked/ChAdvTCPAnalysis.html

        'create response array
        Dim KeepAliveBytes(11) As Byte

        'convert value to bytes and throw them into the array in the right order
        'get on-off value (2 different conditions) and assign it to the first byte of the response
        Dim onoff() As Byte = New Byte(3) {}
        If KeepAliveInterval > 0 Then
            onoff = BitConverter.GetBytes(CType(1, UInt32))
        Else
            onoff = BitConverter.GetBytes(CType(0, UInt32))
        End If

        'get the Inactive time and interval tiem from original question code
        Dim KeepAliveTimerBytes() As Byte = BitConverter.GetBytes(CUInt(KeepAliveInterval))
        Dim KeepAliveRepeatPeriodBytes() As Byte = BitConverter.GetBytes(CUInt(KeepAliveWaitPeriod))

        'recombine everything 
        Array.Copy(onoff, 0, KeepAliveBytes, 0, 4)
        Array.Copy(KeepAliveTimerBytes, 0, KeepAliveBytes, 4, 4)
        Array.Copy(KeepAliveRepeatPeriodBytes, 0, KeepAliveBytes, 8, 4)
        Return KeepAliveBytes

    End Function
#End Region


#Region " Common Methods "

    Private Sub ProcessNewData(NewBytes() As Byte)

        If Me.ActiveCustomSentenceSearch IsNot Nothing Then

            'add the incoming bytes to our unused buffer
            UnusedBuffer.AddRange(NewBytes)

            If Me.MessageDelimiters IsNot Nothing Then
                'how many packets are there in the buffer?
                ' 1) see if an end delimiter arrives in the buffer by searching for the final delimiter byte

                Dim NewSentence As Boolean = False
                Dim CurrentOffset As Integer = 0
                CurrentOffset = 0

                'find the first possible end point
                CurrentOffset = NewBytes.Length - 1
                While CurrentOffset >= 0

                    'if we find the last byte of the end in the buffer
                    If NewBytes(CurrentOffset) = Me.MessageDelimiters.EndBytes(Me.MessageDelimiters.EndBytes.Length - 1) Then
                        'and there is more than 1 byte in the end sentence, 
                        If CurrentOffset >= 1 And Me.MessageDelimiters.EndBytes.Length > 1 Then
                            'and it's preceeded by the other end sentence byte (yes, I know, GPS specific assumption of how the delimiter works, but allowable).... 
                            If NewBytes(CurrentOffset - 1) = Me.MessageDelimiters.EndBytes(Me.MessageDelimiters.EndBytes.Length - 2) Then
                                NewSentence = True
                            End If
                        Else
                            'if it's just a single byte delimiter, then we mark that there is a new sentence
                            NewSentence = True
                        End If
                    End If

                    'and move down
                    CurrentOffset -= 1
                End While

                'if there is no end sentence found, just store the data to the local packet buffer and end processing (no packets found)
                If NewSentence Then
                    'if there is a new sentence, let's use our delimiters to actually pull them out now

                    'use the first sentence found (this is the tricky way he does it to speed the process, searches on data we know can be there)
                    Dim SearchReturn As BufferSearchReturnData = Me.ActiveCustomSentenceSearch(Me.UnusedBuffer)

                    'if we get something in the search return with bytes.

                    If SearchReturn IsNot Nothing Then
                        'look for all the new found sentences
                        For Each FoundBytes As Byte() In SearchReturn.FoundStrings
                            'and begin forwarding them on the new data recieved event as new byte sequences
                            'note: we are not validating the CRC, there's enough echo's in the response that we can live by them alone for now
                            RaiseEvent NewDataReceived(Me, FoundBytes)
                        Next

                        'we also need to dispose of the inbound SearchReturn.RemainingBuffer on SearchReturn
                        Me.UnusedBuffer = SearchReturn.RemainingBuffer

                    End If
                End If
            Else
                'there is no end-delimiter/encapsulating bytes knows, call the function using our own unused buffer
                Dim SearchReturn As BufferSearchReturnData = Me.ActiveCustomSentenceSearch(Me.UnusedBuffer)

                'if we found at least one sentence meeting the expected pattern in the data
                If SearchReturn IsNot Nothing Then
                    'then forward each sentence on to the new data event handler for this current class instance, each time
                    For Each FoundBytes As Byte() In SearchReturn.FoundStrings
                        'and begin forwarding them on the new data recieved event as new byte sequences
                        'note: we are not validating the CRC
                        RaiseEvent NewDataReceived(Me, FoundBytes)
                    Next

                    'we also need to dispose of the inbound SearchReturn.RemaingBufer to the Inbound Buffer
                    Me.UnusedBuffer = SearchReturn.RemainingBuffer

                End If
            End If

        Else
            'there is no custom sentence handler, let's just forward lthe data to the programmer.
            RaiseEvent NewDataReceived(Me, NewBytes)
        End If

    End Sub

    'This function determines if a new, full packet has arrived, then copies it to the outbound global
    'queue (though its encapsulation bytes) and then resets otbyte counters. This should be fairlly quick
    Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, Me.MessageDelimiters.StartBytes, Me.MessageDelimiters.EndBytes, Me.MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function

#End Region


End Class
