Imports ixdeMex.Framework.CommsV2.Parsing

Namespace CommsV2
    Public Class TCPMultiServerConnection
#Region "Public Events"
        ''' <summary>
        ''' May be raised more than once for the same connection, for example by a failed receive
        ''' and then by Shutdown. TCPMultiServer ignores the repeats.
        ''' </summary>
        Public Event ConnectionFaulted(Sender As TCPMultiServerConnection)
        Public Event NewDataReceived(Sender As TCPMultiServerConnection, NewData As Byte())
        Public Event RawDatareceived(Sender As TCPMultiServerConnection, NewData As Byte())
        ''' <summary>
        ''' Carries the byte count that each completed send reports. TCPMultiServer sums these for
        ''' its bandwidth figure.
        ''' </summary>
        Public Event DataSent(Sender As TCPMultiServerConnection, BytesSent As Integer)
#End Region

#Region "Public Properties"
        Public Property ActiveSocket As System.Net.Sockets.Socket = Nothing
        Public Property InactivityTimerActive As Boolean = False
        ''' <summary>
        ''' When set, incoming bytes collect in UnusedBuffer and only search results are raised
        ''' through NewDataReceived. When Nothing, each read is raised as it arrives.
        ''' </summary>
        Public Property ActiveCustomSentenceSearch As CustomSencenceSearch
        ''' <summary>
        ''' When set, ProcessNewData runs the search only for reads that contain the end delimiter.
        ''' </summary>
        Public Property MessageDelimiters As ComDelimiters
        Public Property EventCounter As Long = 0

        ''' <summary>
        ''' Returns an empty string when there is no socket or no remote endpoint, or when reading
        ''' the endpoint throws, such as after the socket was closed.
        ''' </summary>
        Public ReadOnly Property IPAddress As String
            Get
                Try
                    If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                        Dim ipep As System.Net.IPEndPoint = TryCast(ActiveSocket.RemoteEndPoint, System.Net.IPEndPoint)
                        If ipep IsNot Nothing Then
                            Return ipep.Address.ToString
                        End If
                    End If
                Catch ex As Exception
                End Try

                Return ""
            End Get
        End Property
#End Region

#Region "Private Objects"
        Private ReceiveBuffer(10 * 1024 - 1) As Byte 'Value of the amount of bytes to read per read event
        ''' <summary>
        ''' Starts True, so callbacks do nothing until Start, and they stop again after Shutdown.
        ''' </summary>
        Private Property IsShutdown As Boolean = True
        Private InactivityTimer As System.Threading.Timer
        Private LastDataEpoch As System.DateTime = DateTime.UtcNow
        Private _UnusedBuffer As List(Of Byte) = New List(Of Byte)

        ''' <summary>
        ''' Holds received bytes that are not yet part of a found sentence. Callers get the live
        ''' list, not a copy, and each successful search replaces it with its RemainingBuffer.
        ''' </summary>
        Public Property UnusedBuffer As List(Of Byte)
            Get
                Return _UnusedBuffer
            End Get
            Private Set(value As List(Of Byte))
                _UnusedBuffer = value
            End Set
        End Property
#End Region

#Region "Constructor"
        Public Sub New(newSocket As System.Net.Sockets.Socket)
            ActiveSocket = newSocket
        End Sub
#End Region

#Region "Public Methods"
        Public Sub Start()
            ' Cleared before BeginReceive, because ReceiveCallback ignores any completion while
            ' IsShutdown is True.
            IsShutdown = False
            'Set default sentence search if none is selected
            If MessageDelimiters IsNot Nothing And ActiveCustomSentenceSearch Is Nothing Then
                ' ParseSimpleSentence is installed only when delimiters are set and no search was
                ' given, so a search supplied by the server takes precedence.
                ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence
            End If

            'Begin the asynchronous reading
            ActiveSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallback, ActiveSocket)

            ' Read only here, so it must be set before Start to have any effect. The timer first
            ' fires after 60 s and then every 60 s.
            If InactivityTimerActive Then
                'Start the inactivity timer
                InactivityTimer = New System.Threading.Timer(AddressOf InactivityTimerElapsed, Nothing, 60000, 60000)
            End If
        End Sub

        ''' <summary>
        ''' Raises ConnectionFaulted every time it is called, even when the socket is already
        ''' closed. The server relies on its own list to ignore the repeat.
        ''' </summary>
        Public Sub Shutdown()
            'Stop the receive and send callbacks from processing any further data.
            IsShutdown = True

            'Stop the inactivity timer.
            If InactivityTimer IsNot Nothing Then
                InactivityTimer.Dispose()
                InactivityTimer = Nothing
            End If

            'Shut down the active socket.
            If ActiveSocket IsNot Nothing Then
                ' Socket.Shutdown throws on a socket that is not connected, hence the check.
                If ActiveSocket.Connected Then
                    ActiveSocket.Shutdown(Net.Sockets.SocketShutdown.Both)
                End If
                ActiveSocket.Close()
                ActiveSocket.Dispose()
                ' Cleared so that Send and IPAddress see no socket after shutdown.
                ActiveSocket = Nothing
            End If

            'Fault the Connection
            RaiseEvent ConnectionFaulted(Me)
        End Sub
#End Region

#Region "Send Methods"
        Public Sub Send(StringToSend As String)
            ' ASCII encoding turns any character outside 0 to 127 into '?'.
            Dim outBytes() As Byte = Text.ASCIIEncoding.ASCII.GetBytes(StringToSend)
            Send(outBytes)
        End Sub

        Public Sub Send(BytesToSend As Byte())
            ' Sends are dropped without notice after Shutdown or before Start.
            If IsShutdown = False And ActiveSocket IsNot Nothing Then
                Try
                    ' A Nothing array throws here and, like any failure to begin the send, faults
                    ' the connection. An empty array sends nothing.
                    If BytesToSend.Length = 0 Then Exit Sub
                    ' The socket goes in as state, so SendCallback ends the send on the socket
                    ' that began it.
                    ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, Net.Sockets.SocketFlags.None, AddressOf SendCallback, ActiveSocket)
                Catch ex As Exception
                    Try
                        RaiseEvent ConnectionFaulted(Me)
                    Catch ex2 As Exception
                        Console.WriteLine("Error faulting connection. Contact ZenveTia Support!!!")
                    End Try
                End Try
            End If
        End Sub
#End Region

#Region "Receive Methods"
        Private Sub ReceiveCallback(ar As IAsyncResult)
            If IsShutdown = False Then
                ' Exceptions from EndReceive, and from NewDataReceived or RawDatareceived
                ' handlers, land in the catch below and fault the connection.
                Try
                    Dim state As Net.Sockets.Socket = CType(ar.AsyncState, System.Net.Sockets.Socket)
                    Dim bytesRead = state.EndReceive(ar)

                    ' A zero-byte read means the remote side closed the connection.
                    If bytesRead = 0 Then
                        RaiseEvent ConnectionFaulted(Me)
                    Else
                        'Track when this packet was received for inactivity purposes
                        LastDataEpoch = Now().ToUniversalTime

                        ' Copied out because the next BeginReceive reuses ReceiveBuffer. For
                        ' example, a 300-byte read yields a 300-element array with indices 0 to
                        ' 299.
                        Dim newBytes((bytesRead - 1)) As Byte
                        ' ProcessNewData runs before RawDatareceived for the same read, and both
                        ' finish before the next receive starts, so slow handlers hold up this
                        ' client.
                        Array.Copy(ReceiveBuffer, 0, newBytes, 0, bytesRead)

                        'Process the bytes into packets or whatever we want to do
                        ProcessNewData(newBytes)

                        'Raise the Raw Data Event
                        RaiseEvent RawDatareceived(Me, newBytes)

                        'Initiate another receive for this client
                        ActiveSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallback, ActiveSocket)
                    End If
                Catch ex As Exception
                    'Something went wrong with this client, fault the connection and move on
                    RaiseEvent ConnectionFaulted(Me)
                End Try
            End If
        End Sub
#End Region

#Region "Transmit Methods"
        Private Sub SendCallback(ar As IAsyncResult)
            If IsShutdown = False Then
                Try
                    Dim state As Net.Sockets.Socket = CType(ar.AsyncState, System.Net.Sockets.Socket)
                    Dim bytesSent = state.EndSend(ar)

                    ' A zero-byte completion is treated as a dead connection.
                    If bytesSent = 0 Then
                        RaiseEvent ConnectionFaulted(Me)
                    Else
                        ' Feeds the bandwidth counter of TCPMultiServer.
                        RaiseEvent DataSent(Me, bytesSent)
                    End If
                Catch ex As Exception
                    'Something went wrong with this client, fault the connection and move on
                    RaiseEvent ConnectionFaulted(Me)
                End Try
            End If
        End Sub
#End Region

#Region "Inactivity Timer"
        Private Sub InactivityTimerElapsed(ByVal state As Object)
        End Sub
#End Region

#Region "Data Processing"
        Private Sub ProcessNewData(NewBytes() As Byte)
            If ActiveCustomSentenceSearch IsNot Nothing Then
                'Custom sentence run method
                UnusedBuffer.AddRange(NewBytes)

                'If we have valid end chars in the data, search the stack for a valid sentence (so we don't keep searching the entire stack for an end)
                If MessageDelimiters IsNot Nothing Then
                    ' Becomes True if any position in this read matches. For example, with
                    ' EndBytes {13, 10}, a read containing 13 then 10 sets it, but a 10 preceded
                    ' by any other byte does not.
                    Dim foundEnd As Boolean = False
                    Dim i As Integer = 0
                    For i = NewBytes.Length - 1 To 0 Step -1
                        If NewBytes(i) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                            ' At index 0 the byte before belongs to the previous read, so the
                            ' match is accepted unchecked. A one-byte EndBytes accepts any match.
                            If i >= 1 And MessageDelimiters.EndBytes.Length > 1 Then
                                If NewBytes(i - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then foundEnd = True
                            Else
                                foundEnd = True
                            End If
                        End If
                    Next
                    If foundEnd Then
                        ' The whole UnusedBuffer is searched, not just the new read, so a sentence
                        ' split across reads is found once its end arrives.
                        Dim BufferRun As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                        ' On Nothing, no event is raised and the buffered bytes wait for the next
                        ' read that contains an end delimiter.
                        If BufferRun IsNot Nothing Then
                            For Each NewData As Byte() In BufferRun.FoundStrings
                                RaiseEvent NewDataReceived(Me, NewData)
                            Next
                            ' Sentences are raised in the order the search returns them, and then
                            ' the buffer becomes whatever the search left over.
                            UnusedBuffer = BufferRun.RemainingBuffer
                        End If
                    End If
                Else

                    ' Without delimiters there is no end check, so the search runs over the full
                    ' buffer after every read.
                    Dim BufferRun As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                    If BufferRun IsNot Nothing Then
                        For Each NewData As Byte() In BufferRun.FoundStrings
                            RaiseEvent NewDataReceived(Me, NewData)
                        Next
                        UnusedBuffer = BufferRun.RemainingBuffer
                    End If
                End If
            Else
                'No sentence search defined, just output the raw data
                RaiseEvent NewDataReceived(Me, NewBytes)
            End If
        End Sub

        Private Function ParseSimpleSentence(LocalBuffer As List(Of Byte)) As BufferSearchReturnData
            ' Uses whatever MessageDelimiters holds at the moment of each search.
            Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
        End Function
#End Region

    End Class
End Namespace
