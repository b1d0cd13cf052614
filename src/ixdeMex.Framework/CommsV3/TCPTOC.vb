Imports System.Net.Sockets
Imports System.Text
Imports System.Net
Imports ixdeMex.Framework.CommsV2.Parsing
Imports ixdeMex.Framework.CommsV2

Namespace CommsV3
''' <summary>
''' A class that provides basic TCP server functionality (ie non-secure communication strategies only). This is an orphaned class, beyond the scope of the comms drivers, used to provide very simple TCP server functionality to a module.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class TCPServer

    ''' <summary>
    ''' Privately stores the port which this server is listening on
    ''' </summary>
    ''' <remarks></remarks>
    Private _ListenPort As Integer = 0

    ''' <summary>
    ''' Privately stores the status of the server
    ''' </summary>
    ''' <remarks></remarks>
    Private _Status As ConnectionStatus = ConnectionStatus.NotStarted

    ''' <summary>
    ''' The listener used for accepting new socket connections. A different socket is created for the returned connection.
    ''' </summary>
    ''' <remarks></remarks>
    Protected ListenerSocket As Socket = Nothing
    ''' <summary>
    ''' The active socket which is hosting the currently active TCP connection
    ''' </summary>
    ''' <remarks></remarks>
    Protected ActiveSocket As Socket = Nothing
    ''' <summary>
    ''' Buffer used for receiving data
    ''' </summary>
    ''' <remarks></remarks>
    Protected ReceiveBuffer(8191) As Byte

    ''' <summary>
    ''' If a custom sentence creator has been provided, this field stores that creator.
    ''' </summary>
    ''' <remarks></remarks>
    Protected ActiveCustomSentenceSearch As CustomSencenceSearch

    ''' <summary>
    ''' If a custom delimeter has been provided, this field stores that delimeter history.
    ''' </summary>
    ''' <remarks></remarks>
    Protected MessageDelimiters As ComDelimiters

    ''' <summary>
    ''' Buffer holding old incomplete data sets, each with a complete start delimeter and potentially a complete end delimeter. Old data will be dropped to stop this growing int ot infinity
    ''' </summary>
    ''' <remarks></remarks>
    Protected UnusedBuffer As New System.Collections.Generic.List(Of Byte)

    ''' <summary>
    ''' Connection status of a connection has changed
    ''' </summary>
    ''' <param name="sender">The connection</param>
    ''' <param name="newStatus">The new status of this connection</param>
    ''' <remarks></remarks>
    Public MustOverride Sub StatusChanged(ByVal sender As TCPServer, ByVal newStatus As ConnectionStatus)

    ''' <summary>
    ''' New data has been received by the server outer class
    ''' </summary>
    ''' <param name="sender">An instance of the server that received the data</param>
    ''' <param name="newData">The new data</param>
    ''' <remarks></remarks>
    Public MustOverride Sub NewDataReceived(ByVal sender As TCPServer, ByVal newData() As Byte)


    ''' <summary>
    ''' Gets the port which the server is listeneing on. A value of 0 means this server is not currently listening.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ListenPort() As Integer
        Get
            Return _ListenPort
        End Get
    End Property

    ''' <summary>
    ''' Gets the status of the server. Note this is also raised as an event.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Status() As ConnectionStatus
        Get
            Return _Status
        End Get
        Private Set(ByVal value As ConnectionStatus)
            _Status = value
            StatusChanged(Me, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets the ip address of the currently connected device only if the connection is established. This information is presented to the core module for monitoring purposes
    ''' </summary>
    ''' <value></value>
    ''' <returns>Null if device is not connected, else the ip address of the connected device</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IPAddress() As String
        Get
            If ActiveSocket Is Nothing OrElse ActiveSocket.Connected = False Then
                Return Nothing
            Else
                Return CType(ActiveSocket.RemoteEndPoint, IPEndPoint).Address.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Places the server into the ready state, binding to the relevant network card and listening for connections. A single active connection will be established if a client communicates with the server on the provided port.
    ''' </summary>
    ''' <param name="port">The port to listen on</param>
    ''' <remarks></remarks>
    Public Sub Start(ByVal port As Integer)
        ' Ensure that a duplicate start is not attempted
        If ListenerSocket IsNot Nothing Then
            Throw New Exception("Error: Duplicate startup. Please call shutdown before calling start again.")
        End If

        ' Check if data had previously been set up
        _ListenPort = port

        ' Set up a new listen socket
        ListenerSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            ListenerSocket.Bind(New IPEndPoint(System.Net.IPAddress.Any, ListenPort))
            ListenerSocket.Listen(5)
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
        Catch
            ListenerSocket.Close()
            ListenerSocket = Nothing
            _ListenPort = 0
            Throw
        End Try
        Status = ConnectionStatus.Listening

    End Sub

    ''' <summary>
    ''' Clears the listen socket and active socket connections, placing the server into a state where no communications will take place. This is usually called when the device is attempting to close any connections at the conclusion of the client request
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Shutdown()

        _ListenPort = 0

        ' Set the listen socket to a null state if it is valid
        If ListenerSocket IsNot Nothing Then
            ListenerSocket.Close()
            ListenerSocket.Dispose()
            ListenerSocket = Nothing
        End If

        ' Set the active socket to a null state if it is valid
        If ActiveSocket IsNot Nothing Then
            If ActiveSocket.Connected Then ActiveSocket.Shutdown(SocketShutdown.Both)
            ActiveSocket.Close()
            ActiveSocket.Dispose()
            ActiveSocket = Nothing
        End If

        ' Set the status back to null
        Status = ConnectionStatus.Closed

    End Sub

    ''' <summary>
    ''' Shortcut function to allow sending of strings instead of feeding bytes to the server
    ''' </summary>
    ''' <param name="StringToSend">The string to convert to bytes and send out the active socket</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal StringToSend As String)
        ' If we are just sending plain text, convert to ascii
        Dim byte_message As Byte() = Encoding.ASCII.GetBytes(StringToSend)
        Send(byte_message)
    End Sub

    ''' <summary>
    ''' Sends data on the active socket. If no active socket is running, then no data is sent.
    ''' </summary>
    ''' <param name="BytesToSend">The bytes to send out the active socket</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal BytesToSend() As Byte)

        ' If the connection is running, send the data. Else this is just ignored
        If ActiveSocket IsNot Nothing AndAlso ActiveSocket.Connected Then
            Try
                ' Send the data
                If BytesToSend.Length = 0 Then Exit Sub
                ActiveSocket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, ActiveSocket)
            Catch ex As Exception
                ' Close the connection
                If ActiveSocket IsNot Nothing Then
                    If ActiveSocket.Connected Then ActiveSocket.Shutdown(SocketShutdown.Both)
                    ActiveSocket.Close()
                    ActiveSocket.Dispose()
                End If

                ' Restart the listening sequence
                ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
                Status = ConnectionStatus.Listening
                ' Ignore error as the communication either failed or succeeded
            End Try
        End If
    End Sub

    Private Sub AcceptCallback(ByVal ar As IAsyncResult)
        ' AcceptCallback - Procedure called when new connection is made
        ' ************************************************************************************************************
        ' Name:        AcceptCallback
        ' Description: New socket connection
        ' Parameters:  ar - used to contain details about connection
        ' Return:      N/A
        ' ************************************************************************************************************

        If _ListenPort = 0 Then
            Return
        End If

        ' ------------------------------------------------------------------------------------------------------------
        ' Get the new client connection
        ' ------------------------------------------------------------------------------------------------------------
        Dim newClientSocket As Socket = Nothing
        Try
            newClientSocket = ListenerSocket.EndAccept(ar)

            ' Check if the active socket is in fact dead. Can get out of step if there is a network issue detected on only one side which is not transmitted
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected = False Then
                    ActiveSocket.Close()
                    ActiveSocket.Dispose()
                    ActiveSocket = Nothing
                End If
            End If

            ' If there is no active socket in play, and this is new (or a new connection is being established), begin the receive callback on a new thread
            If ActiveSocket Is Nothing Then
                ' Set this as the active socket and start a new accept callback
                newClientSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, newClientSocket)
                ActiveSocket = newClientSocket

                ' Note: while this should be raised on the connect, often a listen callback is reached before the connect event is received
                Status = ConnectionStatus.Connected
            Else
                ' Ignore any proceeding connections
                If newClientSocket.Connected Then newClientSocket.Shutdown(SocketShutdown.Both)
                newClientSocket.Close()
                newClientSocket.Dispose()

            End If

        Catch ex As Exception
            ' Close the connection
            If newClientSocket IsNot Nothing Then
                If newClientSocket.Connected Then newClientSocket.Shutdown(SocketShutdown.Both)
                newClientSocket.Close()
                newClientSocket.Dispose()
            End If

            ' Restart the listen socket
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
            Status = ConnectionStatus.Listening
        End Try 'Termination for the try connect

    End Sub

    Private Sub SendCallback(ByVal ar As IAsyncResult)
        ' SendCallback - Callback once send has been completed
        ' ************************************************************************************************************
        ' Name:        SendCallback
        ' Description: When the send is copmpleted asychronously
        ' Parameters:  ar - return code indicating success/failure
        ' Return:      N/A
        ' ************************************************************************************************************

        If _ListenPort = 0 Then
            Return
        End If

        ' ------------------------------------------------------------------------------------------------------------
        ' Ensure that no errors have been thrown on the send command
        ' ------------------------------------------------------------------------------------------------------------
        If ar.AsyncState Is Nothing Then
            ' Something's gone wrong
            ' Close the connection
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected Then ActiveSocket.Shutdown(SocketShutdown.Both)
                ActiveSocket.Close()
                ActiveSocket.Dispose()
            End If

            ' Restart the listening sequence
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
            Return
        End If

        ' ------------------------------------------------------------------------------------------------------------
        ' Read how many bytes were sent
        ' ------------------------------------------------------------------------------------------------------------
        Dim rcvSocket As Socket = Nothing
        Try
            ' Record the number of bytes sent, and the socket being used
            rcvSocket = CType(ar.AsyncState, Socket)
            Dim num_bytes_written As Integer = rcvSocket.EndSend(ar)

            ' If no bytes were sent, then the connection has been closed
            If num_bytes_written = 0 Then
                ' We disconnected, so clean up
                If rcvSocket.Connected Then rcvSocket.Shutdown(SocketShutdown.Both)
                rcvSocket.Close()
                rcvSocket.Dispose()

                ' Restart the listening sequence
                ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
                Status = ConnectionStatus.Listening
            End If

        Catch ex As Exception
            ' Close the connection if it is valid
            If rcvSocket IsNot Nothing Then
                If rcvSocket.Connected Then rcvSocket.Shutdown(SocketShutdown.Both)
                rcvSocket.Close()
                rcvSocket.Dispose()
            End If

            ' Restart the listening sequence
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
            Status = ConnectionStatus.Listening
            ' Ignore error as the communication either failed or succeeded
        End Try
    End Sub


    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        ' RecieveCallback - Callback on activation of data reception on socket
        ' ************************************************************************************************************
        ' Name:        RecieveCallback
        ' Description: When the TCP connection receives data this is called to push data to controller
        ' Parameters:  ar - TCP socket being used
        ' Return:      N/A
        ' ************************************************************************************************************

        If _ListenPort = 0 Then
            Return
        End If

        ' ------------------------------------------------------------------------------------------------------------
        ' Read in the number of bytes read by the receive
        ' ------------------------------------------------------------------------------------------------------------
        If ar.AsyncState Is Nothing Then
            ' Something's gone wrong
            ' Close the connection
            If ActiveSocket IsNot Nothing Then
                If ActiveSocket.Connected Then ActiveSocket.Shutdown(SocketShutdown.Both)
                ActiveSocket.Close()
                ActiveSocket.Dispose()
            End If

            ' Restart the listening sequence
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
            Return
        End If

        ' Set the socket to a null value in case an error occurs on the first line here
        Dim recSocket As Socket = Nothing
        Try
            recSocket = CType(ar.AsyncState, Socket)
            Dim rxBytes As Integer = recSocket.EndReceive(ar)
            If rxBytes = 0 Then
                ' Should be an indication that the conneciton has been closed. Catch otherwise may be thrown.
                If recSocket.Connected Then recSocket.Shutdown(SocketShutdown.Both)
                recSocket.Close()
                recSocket.Dispose()

                ' Restart the listening sequence
                ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
                Status = ConnectionStatus.Listening
            Else
                ' Need to strip the buffer down to the exact size of data recieved and push that out
                Dim raw_result() As Byte = New Byte(rxBytes - 1) {}
                Array.Copy(ReceiveBuffer, 0, raw_result, 0, rxBytes)

                ' Next, process the new data depending on the request from the core module
                ProcessNewData(raw_result)

                ' Start a new receive
                recSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, recSocket)
            End If
        Catch ex As Exception
            ' Bypass errors and force reconnection if the socket wasnt actually closed but there is an error sending (otherwise the connection will just remain closed)
            ' Close the connection if it is valid
            If recSocket IsNot Nothing Then
                If recSocket.Connected Then recSocket.Shutdown(SocketShutdown.Both)
                recSocket.Close()
                recSocket.Dispose()
            End If

            ' Restart the listening sequence
            ListenerSocket.BeginAccept(AddressOf AcceptCallback, Nothing)
            Status = ConnectionStatus.Listening
        End Try

    End Sub

    Private Sub ProcessNewData(ByVal NewBytes() As Byte)
        ' First, check if we are expecting custom data. If this is the case, need to run it through the simple data parser to determine if the byte string is truly an individual string, not just a part of one
        If ActiveCustomSentenceSearch IsNot Nothing Then
            ' We are using a custom server function to parse data
            ' Add the new data to the buffer
            UnusedBuffer.AddRange(NewBytes)
            If MessageDelimiters IsNot Nothing Then
                ' Processes start/end delimited sentences

                ' Need to convert from string to string objects
                ' Need to check for end of string after start, or we could read in potentially a huge amount of data before finding the end of the first string
                Dim EndDataFound As Boolean = False
                Dim DelimLoc As Integer = 0

                ' Start at the end of the new buffer and work backwards, looking for an END to the buffer
                DelimLoc = NewBytes.Length - 1
                While DelimLoc >= 0
                    If NewBytes(DelimLoc) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                        If DelimLoc >= 1 And (MessageDelimiters.EndBytes.Length > 1) Then
                            If NewBytes(DelimLoc - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then
                                EndDataFound = True
                            End If
                        Else
                            EndDataFound = True
                        End If
                    End If
                    DelimLoc = DelimLoc - 1
                End While

                ' Just check for an end delimiter, then call the search function if this is seen
                If EndDataFound = True Then
                    Dim NewData As BufferSearchReturnData = ActiveCustomSentenceSearch(UnusedBuffer)
                    ' If data was found, we are ok to process, else try to find more on the next iteration
                    If NewData IsNot Nothing Then
                        ' Push out any new strings found
                        For Each NewAdd As Byte() In NewData.FoundStrings
                            NewDataReceived(Me, NewAdd)
                        Next
                        ' Add any local buffer back
                        UnusedBuffer = NewData.RemainingBuffer
                    End If
                End If
            Else
                ' No end delimiters provided
                ' Just check to see if callback function provides no data
                Dim NewData As BufferSearchReturnData = ActiveCustomSentenceSearch(UnusedBuffer)
                ' If data was found, we are ok to process, else try to find more on the next iteration
                If NewData IsNot Nothing Then
                    ' Push out any new strings found
                    For Each NewAdd As Byte() In NewData.FoundStrings
                        NewDataReceived(Me, NewAdd)
                    Next
                    ' Add any local buffer back
                    UnusedBuffer = NewData.RemainingBuffer
                End If
            End If


        Else
            ' Otherwise, just push out all data, regardless
            NewDataReceived(Me, NewBytes)
        End If
    End Sub


    Protected Function ParseSimpleSentence(ByVal LocalBuffer As System.Collections.Generic.List(Of Byte)) As BufferSearchReturnData
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function

End Class

''' <summary>
''' A class extending the TCP Server class, which enables the class to be used as a module
''' </summary>
''' <remarks>The class is not available as a standard puprose class for external use as the general module implementation is that new files for connection types will need to be produced on an individual basis to accomodate the version changes between products. This enables each product to accomodate differences, rather than shoe horning a base class to suit all current and proposed devices.</remarks>
Public Class StandaloneTCPServer
    Inherits TCPServer

    Public Event NewDataReceivedEvent(ByVal sender As TCPServer, ByVal newData() As Byte)
    Public Overrides Sub NewDataReceived(ByVal sender As TCPServer, ByVal newData() As Byte)
        RaiseEvent NewDataReceivedEvent(sender, newData)
    End Sub
    Public Event StatusChanedEvent(ByVal sender As TCPServer, ByVal newStatus As ConnectionStatus)
    Public Overrides Sub StatusChanged(ByVal sender As TCPServer, ByVal newStatus As ConnectionStatus)
        RaiseEvent StatusChanedEvent(sender, newStatus)
    End Sub
End Class

End Namespace
