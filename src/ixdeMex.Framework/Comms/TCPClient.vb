Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports ixdeMex.Framework.CommsV2.Parsing
Imports ixdeMex.Framework.CommsV2
Imports System.Collections.Generic
Imports System.ComponentModel
Imports ixdeMex.Framework.CommsV2.Serialisation

Namespace Comms
''' <summary>
''' A class that provides a client TCP implementation for connecting to another server.
''' </summary>
''' <remarks></remarks>
Public Class SATCPClient
    Implements IClientConnection


    ''' <summary>
    ''' Private reference to the status of the connection
    ''' </summary>
    ''' <remarks></remarks>
    Private _Status As ConnectionStatus
    ''' <summary>
    ''' Socket used for communication
    ''' </summary>
    ''' <remarks></remarks>
    Private _Socket As Socket
    ''' <summary>
    ''' Settings associated with this connection
    ''' </summary>
    ''' <remarks></remarks>
    Private _ClientSettings As ClientTCPSettings
    ''' <summary>
    ''' Buffer holding old incomplete data sets, each with a complete start delimeter and potentially a complete end delimeter. Old data will be dropped to stop this growing int ot infinity
    ''' </summary>
    ''' <remarks></remarks>
    Private _UnusedBuffer As New List(Of Byte)
    ''' <summary>
    ''' Data from a previous communications operation that is partial where a start/end delimeter sentance is being used but not enough characters were received
    ''' </summary>
    ''' <remarks></remarks>
    Private _PendingReceivedData As String
    ''' <summary>
    ''' Flag indicating if the client was shut down as a result of the user calling the close routine, as distinct from a networking error
    ''' </summary>
    ''' <remarks></remarks>
    Private _ShutdownByUser As Boolean = False


    ''' <summary>
    ''' If a custom delimeter has been provided, this field stores that delimeter history.
    ''' </summary>
    ''' <remarks></remarks>
    Private CustomDelimiters As ComDelimiters = Nothing


    ''' <summary>
    ''' Private reference to the custom sentence processing function
    ''' </summary>
    ''' <remarks></remarks>
    Private myCustomSencenceSearch As Parsing.CustomSencenceSearch


    ''' <summary>
    ''' Connection status of the client has changed
    ''' </summary>
    ''' <param name="sender">The connection</param>
    ''' <param name="newStatus">The new status of this client</param>
    ''' <remarks></remarks>
    Public Event StatusChangeReported(ByVal sender As IClientConnection, ByVal newStatus As ConnectionStatus) Implements IClientConnection.StatusChangeReported


    ''' <summary>
    ''' New data has been received by the server
    ''' </summary>
    ''' <param name="sender">An instance of the server that received the data</param>
    ''' <param name="newData">The new data</param>
    ''' <remarks></remarks>
    Public Event NewDataReceived(ByVal sender As IClientConnection, ByVal newData() As Byte) Implements IClientConnection.NewDataReceived


    ''' <summary>
    ''' The status of the connection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Status() As ConnectionStatus Implements IClientConnection.Status
        Get
            Return _Status
        End Get
    End Property

    Private Sub SetStatus(ByVal value As ConnectionStatus)
        _Status = value
        RaiseEvent StatusChangeReported(Me, value)
    End Sub


    ''' <summary>
    ''' Socket used for communication
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Socket() As Socket
        Get
            Return _Socket
        End Get
        Set(ByVal value As Socket)
            _Socket = value
        End Set
    End Property

    ''' <summary>
    ''' Settings associated with this connection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property ClientSettings() As ClientTCPSettings
        Get
            Return _ClientSettings
        End Get
    End Property

    ''' <summary>
    ''' Buffer holding old incomplete data sets, each with a complete start delimeter and potentially a complete end delimeter. Old data will be dropped to stop this growing int ot infinity
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property UnusedBuffer() As List(Of Byte)
        Get
            Return _UnusedBuffer
        End Get
        Set(ByVal value As List(Of Byte))
            _UnusedBuffer = value
        End Set
    End Property


    ''' <summary>
    ''' Data from a previous communications operation that is partial where a start/end delimeter sentance is being used but not enough characters were received
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PendingReceivedData() As String
        Get
            Return _PendingReceivedData
        End Get
        Set(ByVal value As String)
            _PendingReceivedData = value
        End Set
    End Property


    ''' <summary>
    ''' Flag indicating if the client was shut down as a result of the user calling the close routine, as distinct from a networking error
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property ShutdownByUser() As Boolean
        Get
            Return _ShutdownByUser
        End Get
        Set(ByVal value As Boolean)
            _ShutdownByUser = value
        End Set
    End Property

    ''' <summary>
    ''' Used to start the client
    ''' </summary>
    ''' <param name="NewConnectionSettings">The settings used for this connection</param>
    ''' <remarks></remarks>
    Public Sub Connect(ByVal NewConnectionSettings As IClientSettings) Implements IClientConnection.Connect
        If TypeOf (NewConnectionSettings) Is ClientTCPSettings Then
            Dim LocalConnectionSettings As ClientTCPSettings = DirectCast(NewConnectionSettings, ClientTCPSettings)
            _ClientSettings = LocalConnectionSettings
            If NewConnectionSettings.CustomParsingDelimiters IsNot Nothing Then
                ' Simple defined start/end characters
                CustomDelimiters = NewConnectionSettings.CustomParsingDelimiters
                myCustomSencenceSearch = AddressOf ParseSimpleSentence
            Else
                If NewConnectionSettings.CustomParsingFunction IsNot Nothing Then
                    ' Custom parsing function had been provided
                    myCustomSencenceSearch = NewConnectionSettings.CustomParsingFunction
                End If
            End If

            If Socket IsNot Nothing Then
                Throw New Exception("Each SATCPClient connection can only be started once.")
            End If
            Socket = New Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            If LocalConnectionSettings.ConnectSynchronously = False Then
                SetStatus(ConnectionStatus.Connecting)
                Socket.BeginConnect(ClientSettings.RemoteEndPoint, AddressOf ConnectCallback, Nothing)
            Else
                Socket.Connect(ClientSettings.RemoteEndPoint)
                SetStatus(ConnectionStatus.Connected)
                ' Establish the original asynchronous callbacks
                Dim beginReceiveBuffer(8192) As Byte
                Socket.BeginReceive(beginReceiveBuffer, 0, beginReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, beginReceiveBuffer)
            End If
        Else
            Throw New Exception("Incorrect settings have been provided to the SATCPClient Connect method.")
        End If
    End Sub

    ''' <summary>
    ''' Used to close the connection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close() Implements IClientConnection.Close
        ShutdownByUser = True
        If Socket IsNot Nothing AndAlso Socket.Connected Then
            Socket.Shutdown(SocketShutdown.Both)
        End If
    End Sub

    ''' <summary>
    ''' Sends data to the client
    ''' </summary>
    ''' <param name="BytesToSend">The data to send</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal BytesToSend() As Byte) Implements IClientConnection.Send
        Try
            If BytesToSend.Length = 0 Then Exit Sub
            Socket.BeginSend(BytesToSend, 0, BytesToSend.Length, SocketFlags.None, AddressOf SendCallback, Nothing)
        Catch ex As Exception
            SetStatus(ConnectionStatus.OnError)
            ' Deal with the error on the stream
            If Socket Is Nothing Then
                Socket = New Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Else
                Socket.Disconnect(True)
            End If
            Thread.Sleep(5000)
            Socket.BeginConnect(ClientSettings.RemoteEndPoint, AddressOf ConnectCallback, Nothing)
            ' Ignore the error
        End Try

    End Sub

    ''' <summary>
    ''' Sends data to a particular connection
    ''' </summary>
    ''' <param name="StringToSend">The string to send</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal StringToSend As String) Implements IClientConnection.Send
        ' If we are just sending plain text, convert to ascii
        Dim byte_message As Byte() = Encoding.ASCII.GetBytes(StringToSend)
        Send(byte_message)
    End Sub

    ''' <summary>
    ''' AysnCallback after connection has been attempted
    ''' </summary>
    ''' <param name="ar"></param>
    ''' <remarks></remarks>
    Private Sub ConnectCallback(ByVal ar As IAsyncResult)
        Try
            Socket.EndConnect(ar)
            SetStatus(ConnectionStatus.Connected)
            ' Establish the original asynchronous callbacks
            Dim beginReceiveBuffer(8192) As Byte
            Socket.BeginReceive(beginReceiveBuffer, 0, beginReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, beginReceiveBuffer)
        Catch ex As Exception
            SetStatus(ConnectionStatus.OnError)
            If ShutdownByUser = False Then
                Thread.Sleep(5000)
                SetStatus(ConnectionStatus.Connecting)
                Socket.BeginConnect(ClientSettings.RemoteEndPoint, AddressOf ConnectCallback, Nothing)
            End If
        End Try 'Termination for the try connect

    End Sub

    ''' <summary>
    ''' Asychronous call back for receiving comms
    ''' </summary>
    ''' <param name="ar"></param>
    ''' <remarks></remarks>
    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)
        Try
            Dim rxBytes As Integer = Socket.EndReceive(ar)
            If rxBytes = 0 Then
                ' Should be an indication that the conneciton has been closed. Catch otherwise may be thrown.
                Socket.Close()
                Socket = Nothing
                SetStatus(ConnectionStatus.Closed)
            Else
                Dim Ticks As New Stopwatch
                Ticks.Start()
                Dim rxBuffer() As Byte = CType(ar.AsyncState, Byte())
                If CustomDelimiters IsNot Nothing AndAlso CustomDelimiters.NumOfCharsAfterEndToRetrieve = 0 Then
                    ' Processes start/end delimited sentences
                    Dim TempString As String
                    TempString = BitConverter.ToString(rxBuffer, 0, rxBytes)

                    ' Now we have a new string, check if this string appends to the current buffer, of if it should be appended to a new buffer
                    ' The start is already checked, so the new buffer is only started if a complete start/end delimeter is reached
                    If PendingReceivedData = "" Then
                        PendingReceivedData = TempString
                    Else
                        PendingReceivedData = PendingReceivedData & "-" & TempString
                    End If

                    ' Check if the end delimeter is reached. If so, process. else, just leave it to store
                    Dim EndDelimString As String = BitConverter.ToString(CustomDelimiters.EndBytes)
                    If PendingReceivedData.IndexOf(EndDelimString) >= 0 Then
                        ' At least one complete sentence may be received as a result of this newly received data

                        ' Loop through this dataset and extract any possible sentence
                        Dim StartDelimString As String = BitConverter.ToString(CustomDelimiters.StartBytes)
                        Dim GoingThroughData As Boolean = False
                        While GoingThroughData = False
                            Dim StartPos As Integer = PendingReceivedData.IndexOf(StartDelimString)
                            If StartPos >= 0 Then
                                Dim EndPos As Integer = PendingReceivedData.IndexOf(EndDelimString, StartPos)
                                ' Check that we have a complete start/end/last character string
                                If EndPos > StartPos Then
                                    ' We have an entire string
                                    Dim NewString(CInt((EndPos - StartPos + (CustomDelimiters.EndBytes.Length * 3)) / 3) - 1) As Byte
                                    Dim ByteCount As Integer = 0
                                    Dim CharCount As Integer = 0
                                    For CharCount = StartPos To EndPos + (CustomDelimiters.EndBytes.Length * 3) - 1 Step 3
                                        NewString(ByteCount) = Convert.ToByte(Mid(PendingReceivedData, CharCount + 1, 2), 16)
                                        ByteCount = ByteCount + 1
                                    Next
                                    RaiseEvent NewDataReceived(Me, NewString)
                                    PendingReceivedData = Mid(PendingReceivedData, EndPos + EndDelimString.Length)
                                Else
                                    ' More of the string has not yet been received
                                    GoingThroughData = True
                                End If
                            Else
                                GoingThroughData = True
                                ' Data has been found which has no start delimiter, so just start over. 
                                PendingReceivedData = ""
                            End If

                        End While


                    Else
                        ' No end delimiter received so no complete sequence possible. Waiting for next bit of data
                    End If
                ElseIf myCustomSencenceSearch IsNot Nothing Then
                    ' Processes sentences using a custom function

                    ' Strip the data successfully collected into a reduced array
                    Dim TrimmedArray(rxBytes - 1) As Byte
                    Array.Copy(rxBuffer, 0, TrimmedArray, 0, rxBytes)
                    ' Move the entire buffer of data (including possibly some old data) into a local buffer on the object.
                    UnusedBuffer.AddRange(TrimmedArray)
                    ' Search this buffer for complete sentences
                    Dim CustomSentenceData As BufferSearchReturnData = myCustomSencenceSearch(UnusedBuffer)
                    If CustomSentenceData IsNot Nothing Then
                        ' Pass over any complete sentences which were found
                        For Each NewCustomSentence As Byte() In CustomSentenceData.FoundStrings
                            RaiseEvent NewDataReceived(Me, NewCustomSentence)
                        Next
                        ' Save the remaining buffer including new data plus any possible left over old data
                        UnusedBuffer = CustomSentenceData.RemainingBuffer
                    End If
                Else
                    ' Need to strip the buffer down to the exact size of data recieved and push that out
                    Dim raw_result() As Byte = New Byte(rxBytes - 1) {}
                    Array.Copy(rxBuffer, 0, raw_result, 0, rxBytes)
                    RaiseEvent NewDataReceived(Me, raw_result)
                End If

                ' If the client was not told to shut down for some reason
                If ShutdownByUser = False Then
                    ' Start a new receive
                    Dim beginReceiveBuffer(8192) As Byte
                    Socket.BeginReceive(beginReceiveBuffer, 0, beginReceiveBuffer.Length, SocketFlags.None, AddressOf ReceiveCallback, beginReceiveBuffer)
                End If
            End If
        Catch ex As Exception
            ' Bypass errors and force reconnection if the socket wasnt actually closed but there is an error sending (otherwise the connection will just remain closed)
            SetStatus(ConnectionStatus.OnError)
            If Socket IsNot Nothing Then
                Socket.Close()
                Socket = New Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                Thread.Sleep(5000)
                Socket.BeginConnect(ClientSettings.RemoteEndPoint, AddressOf ConnectCallback, Nothing)
            End If
            ' Ignore the error as want to keep running and end this data stream
        End Try
    End Sub

    ''' <summary>
    ''' Asynchronous callback for sending data
    ''' </summary>
    ''' <param name="ar">Callback</param>
    ''' <remarks></remarks>
    Private Sub SendCallback(ByVal ar As IAsyncResult)
        Try
            Dim num_bytes_written As Integer = Socket.EndSend(ar)

            If num_bytes_written = 0 Then
                ' Should be an indication that the conneciton has been closed. Catch otherwise may be thrown.
                SetStatus(ConnectionStatus.Closed)
            End If
        Catch ex As Exception
            SetStatus(ConnectionStatus.OnError)
            ' Ignore any error as (attempted) sends will just end
        End Try
    End Sub


    Private Function ParseSimpleSentence(ByVal LocalBuffer As System.Collections.Generic.List(Of Byte)) As BufferSearchReturnData
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, CustomDelimiters.StartBytes, CustomDelimiters.EndBytes, CustomDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function


End Class


''' <summary>
''' A class that stores the return information providing details of completed strings found in a current buffer and leftover partial sentence data
''' </summary>
''' <remarks></remarks>
Public Class BufferSearchReturnData
    ''' <summary>
    ''' Privately stores the completed sentences to be returned to the core
    ''' </summary>
    ''' <remarks></remarks>
    Private _FoundStrings As New List(Of Byte())
    ''' <summary>
    ''' Privately stores the remaining buffer of data of partially built sentences
    ''' </summary>
    ''' <remarks></remarks>
    Private _RemainingBuffer As New List(Of Byte)

    ''' <summary>
    ''' The completed sentences to be returned to the core
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FoundStrings() As List(Of Byte())
        Get
            Return _FoundStrings
        End Get
        Set(ByVal value As List(Of Byte()))
            _FoundStrings = value
        End Set
    End Property

    ''' <summary>
    ''' The remaining buffer of data of partially built sentences
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RemainingBuffer() As List(Of Byte)
        Get
            Return _RemainingBuffer
        End Get
        Set(ByVal value As List(Of Byte))
            _RemainingBuffer = value
        End Set
    End Property

End Class

''' <summary>
''' A class that stores the delimeter information which may be used if parsing between lines
''' </summary>
''' <remarks></remarks>
Public Class ComDelimiters

    ''' <summary>
    ''' New creator to enable syntax to set the information and feed it into the creator
    ''' </summary>
    ''' <param name="NewStartBytes">The start bytes of the start delimeter</param>
    ''' <param name="NewEndBytes">The delimeter bytes at the end of the complete sentence</param>
    ''' <param name="NewExtraChars">The number of extra characters to retrieve after the method delimeter (for use in HL7 delimeters)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewStartBytes As Byte(), ByVal NewEndBytes As Byte(), ByVal NewExtraChars As Integer)
        StartBytes = NewStartBytes
        EndBytes = NewEndBytes
        NumOfCharsAfterEndToRetrieve = NewExtraChars
    End Sub


    ''' <summary>
    ''' New creator to enable syntax to set the information and feed it into the creator
    ''' </summary>
    ''' <param name="NewStartString">The start bytes of the start delimeter, as a string</param>
    ''' <param name="NewEndString">The delimeter bytes at the end of the complete sentence, as a string</param>
    ''' <param name="NewExtraChars">The number of extra characters to retrieve after the method delimeter, as a string (for use in HL7 delimeters)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal NewStartString As String, ByVal NewEndString As String, ByVal NewExtraChars As Integer)
        StartBytes = Text.Encoding.ASCII.GetBytes(NewStartString)
        EndBytes = Text.Encoding.ASCII.GetBytes(NewEndString)
        NumOfCharsAfterEndToRetrieve = NewExtraChars
    End Sub

    ''' <summary>
    ''' Privately stores the start bytes of the start delimeter
    ''' </summary>
    ''' <remarks></remarks>
    Private _StartBytes() As Byte
    ''' <summary>
    ''' Privately stores the delimeter bytes at the end of the complete sentence
    ''' </summary>
    ''' <remarks></remarks>
    Private _EndBytes() As Byte
    ''' <summary>
    ''' Privately stores the number of extra characters to retrieve after the method delimeter (for use in HL7 delimeters)
    ''' </summary>
    ''' <remarks></remarks>
    Private _NumOfCharsAfterEndToRetrieve As Integer

    ''' <summary>
    ''' The start bytes of the start delimeter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StartBytes() As Byte()
        Get
            Return _StartBytes
        End Get
        Set(ByVal value As Byte())
            _StartBytes = value
        End Set
    End Property


    ''' <summary>
    ''' The delimeter bytes at the end of the complete sentence
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EndBytes() As Byte()
        Get
            Return _EndBytes
        End Get
        Set(ByVal value As Byte())
            _EndBytes = value
        End Set
    End Property


    ''' <summary>
    ''' The number of extra characters to retrieve after the method delimeter (for use in HL7 delimeters)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NumOfCharsAfterEndToRetrieve() As Integer
        Get
            Return _NumOfCharsAfterEndToRetrieve
        End Get
        Set(ByVal value As Integer)
            _NumOfCharsAfterEndToRetrieve = value
        End Set
    End Property
End Class

End Namespace
