Namespace Comms
''' <summary>
''' Represents a live connection to a remote host.
''' </summary>
Public Class MTCPConnection
    Implements IMTCPConnection

#Region "Events"
    Public Event ConnectionFaulted(ByVal Sender As IMTCPConnection) Implements IMTCPConnection.ConnectionFaulted

    Public Event NewDataReceived(ByVal Sender As IMTCPConnection, ByVal NewData() As Byte)

    Public Event RawDatareceived(ByVal Sender As IMTCPConnection, ByVal NewData() As Byte)


#End Region

#Region "Properties"

    Private _socket As Net.Sockets.Socket

    ''' <summary>
    ''' Exposes the actual socket of the connection.
    ''' </summary>
    Public Property Socket As System.Net.Sockets.Socket Implements IMTCPConnection.Socket
        Get
            Return _socket
        End Get
        Set(ByVal value As System.Net.Sockets.Socket)
            _socket = value
        End Set
    End Property

    ' Used to store the internal buffer
    Private _Buffer() As Byte

    ''' <summary>
    ''' Avails a read only referenced only buffer data coming into the connection
    ''' </summary>
    Public ReadOnly Property Buffer As Byte() Implements IMTCPConnection.Buffer
        Get
            Return _Buffer
        End Get
    End Property


    Private _BytesTransferred As Integer = 0

    ''' <summary>
    ''' Allows for keeping track of how much data is in the buffer.
    ''' </summary>
    Public Property BytesTransferred As Integer Implements IMTCPConnection.BytesTransferred
        Get
            Return _BytesTransferred
        End Get
        Set(ByVal value As Integer)
            _BytesTransferred = value
        End Set
    End Property

    ' Used to store the remnants of a packet in case the packet is fragmented when recieved.


    Private _UnusedBuffer As New List(Of Byte)

    ''' <summary>
    ''' Provides access to the internal UnusedBuffer as a read/write List
    ''' </summary>
    Public Property UnusedBuffer As List(Of Byte) Implements IMTCPConnection.UnusedBuffer
        Get
            Return _UnusedBuffer
        End Get
        Set(ByVal value As List(Of Byte))
            _UnusedBuffer = value
        End Set
    End Property


    ' Used to track if the connection has gone stale and may need to be reaped.
    Private _LastDataReceiptEpoch As DateTime = Now.ToUniversalTime()

    Public ReadOnly Property LastDataReceiptEpoch As Date Implements IMTCPConnection.LastDataReceiptEpoch
        Get
            Return _LastDataReceiptEpoch
        End Get
    End Property

    Private _tag As Object = Nothing

    Public Property Tag As Object Implements IMTCPConnection.Tag
        Get
            Return _tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property


#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes the connection with a new blank receive buffer.
    ''' </summary>
    Public Sub New(ByVal bufferSize As Integer, ByVal NewSocket As Net.Sockets.Socket)
        ReDim _Buffer(bufferSize - 1)
        Socket = NewSocket
    End Sub

    ''' <summary>
    ''' Initializes the connection with an external function to expose complete sentences to the calling server.
    ''' </summary>
    Public Sub New(ByVal bufferSize As Integer, ByVal NewSocket As Net.Sockets.Socket, ByVal ExternalParsingFunction As Parsing.CustomSencenceSearch)
        ReDim _Buffer(bufferSize - 1)
        Socket = NewSocket
        If ExternalParsingFunction IsNot Nothing Then
            myCustomSencenceSearch = ExternalParsingFunction
        End If
    End Sub

    ''' <summary>
    ''' Initializes the connection with the built in raw data parsing engine.
    ''' </summary>
    Public Sub New(ByVal bufferSize As Integer, ByVal NewSocket As Net.Sockets.Socket, ByVal CustomParsingDelimiters As ComDelimiters)
        ReDim _Buffer(bufferSize - 1)
        Socket = NewSocket
        If CustomParsingDelimiters IsNot Nothing Then
            CustomDelimiters = CustomParsingDelimiters
            myCustomSencenceSearch = New Parsing.CustomSencenceSearch(AddressOf ParseSimpleSentence)
        End If
    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Starts asynchronously receiving data at the network socket.
    ''' </summary>
    Public Sub StartReceivingData()
        Socket.BeginReceive(_Buffer, 0, Me.Buffer.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallback, Nothing)
    End Sub

    ''' <summary>
    ''' Sends data on the network socket to the remote endpoint
    ''' </summary>
    Public Sub Send(ByVal BytesToSend() As Byte) Implements IMTCPConnection.Send

        Try
            ' notice that I have not dimensioned the buffer and the length of the buffer is used so that multiple calls to Send command have the same buffer to use 
            Socket.BeginSend(BytesToSend, 0, BytesToSend.Length, Net.Sockets.SocketFlags.None, AddressOf SendComplete, Nothing)
        Catch ex As Exception
            RaiseEvent ConnectionFaulted(Me)
        End Try

    End Sub

    Public Sub Send(ByVal StringToSend As String) Implements IMTCPConnection.Send

        ' We are going to convert input string data to a byte array before sending it. 
        ' Then We will call an overridden Send to send our now converted byte array 
        Dim SendBytes() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(StringToSend)
        Send(SendBytes)

    End Sub

    ''' <summary>
    ''' Closes the socket and releases all allocated resources
    ''' </summary>
    Public Sub Close() Implements IMTCPConnection.Close

        If Not Socket Is Nothing Then
            Try
                If Socket.Connected Then
                    Socket.Shutdown(Net.Sockets.SocketShutdown.Both)
                End If
                Socket.Close()

            Catch ae As Exception
                ' ignore the exception
            End Try
        End If
        Socket = Nothing
        _Buffer = Nothing

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Responsible for handling new data when it comes into the system from the other end and firing the OnNewData event.
    ''' </summary>
    Private Sub ReceiveCallback(ByVal ar As IAsyncResult)

        ' Check to see if there is any data here
        Dim NumOfBytesReadIn As Integer

        Try
            NumOfBytesReadIn = Socket.EndReceive(ar)
            If NumOfBytesReadIn = 0 Then
                '0 bytes read in means the other end has closed the connection. Calling Socket.Close() here will also throw exceptions.
                'Well, if that is the case, then we need to do some managing to make sure we are not losing connections here.
                RaiseEvent ConnectionFaulted(Me)
                Exit Sub
            Else
                _LastDataReceiptEpoch = Now.ToUniversalTime()
                ' This should not normally create a garbage collection issue as the buffer size should mostly be small compared to 85393
                ' Create a new array to hold the NewlyReceived data 
                Dim NewlyReceived(0 To NumOfBytesReadIn - 1) As Byte

                ' Copy data to NewlyReceived from the main buffer so we can sent it out w/o possibility of it being corrupted. 
                Array.Copy(Buffer, 0, NewlyReceived, 0, NumOfBytesReadIn)

                'Begin new operations.

                'The engine needs to parse the NewlyRecived byte array looking for message sentences sepearted by a designated byte sequence(s). 

                If myCustomSencenceSearch IsNot Nothing Then

                    'Copy incoming data to the tail end of the UnusedBuffer
                    UnusedBuffer.AddRange(NewlyReceived)

                    'Logic to not call the search if the last two bytes of the new arrival do not contain one of the end delimiters.

                    'Delimiters are possibly either a single byte or double byte.
                    If CustomDelimiters IsNot Nothing Then

                        'The back two bytes of the NewlyRecived must contain at least one of the end delimiters

                        Dim EndFound As Boolean = False

                        For I As Integer = NewlyReceived.Length - 1 To 0 Step -1
                            If NewlyReceived(I) = CustomDelimiters.EndBytes(CustomDelimiters.EndBytes.Length - 1) Then
                                If I >= 1 AndAlso CustomDelimiters.EndBytes.Length >= 2 Then
                                    If NewlyReceived(I - 1) = CustomDelimiters.EndBytes(CustomDelimiters.EndBytes.Length - 2) Then
                                        EndFound = True
                                    End If
                                Else
                                    EndFound = True 'Already added contents of UnusedBuffer above.
                                End If

                            End If
                        Next

                        If EndFound Then
                            Dim SearchResult As BufferSearchReturnData = myCustomSencenceSearch.Invoke(UnusedBuffer)
                            If SearchResult IsNot Nothing Then
                                'Parse the foundStrings portion of the search results into its own event.
                                For Each FoundString In SearchResult.FoundStrings
                                    RaiseEvent NewDataReceived(Me, FoundString)
                                Next
                                'Reset the connections buffer to only retain all unused data
                                UnusedBuffer = SearchResult.RemainingBuffer
                            End If
                        End If
                    Else
                        'No end delimiter assigned. Just treat them all like the double byte version above.
                        Dim SearchResult As BufferSearchReturnData = myCustomSencenceSearch.Invoke(UnusedBuffer)
                        If SearchResult IsNot Nothing Then
                            'Parse the foundStrings portion of the search results into its own event.
                            For Each FoundString In SearchResult.FoundStrings
                                RaiseEvent NewDataReceived(Me, FoundString)
                            Next
                            'Reset the connections buffer to only retain all unused data
                            UnusedBuffer = SearchResult.RemainingBuffer
                        End If
                    End If
                Else
                    RaiseEvent NewDataReceived(Me, NewlyReceived)
                End If

                RaiseEvent RawDatareceived(Me, NewlyReceived)

                'End New Operations

                'Start receiving again
                Socket.BeginReceive(_Buffer, 0, Me.Buffer.Length, Net.Sockets.SocketFlags.None, AddressOf ReceiveCallback, Nothing)

            End If

        Catch ex As Exception
            ' This catch cannot be initiated by a socket exception. That should be handled above.                         
            ' So this is where we would log errors that occur here because anything that creates the 0 data (connection broken) istution will fire the event to the connectionsbroken event above.
            ' With that in mind, I think we shouls ALWAYS raise the connectionfaulted event here because something could go wrong.
            RaiseEvent ConnectionFaulted(Me)
        End Try
    End Sub

    Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData

        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, CustomDelimiters.StartBytes, CustomDelimiters.EndBytes, CustomDelimiters.NumOfCharsAfterEndToRetrieve)


    End Function

    ''' <summary>
    ''' Fired from sendBytes so when we are done sending data to the client this subroutine is automatically called to ensure nothing goes wrong.
    ''' </summary>
    Private Sub SendComplete(ByVal ar As IAsyncResult)

        ' This subroutine should be the automatically fired by the end of the AsyncSend command sooner or later. 

    End Sub

#End Region

#Region "CustomParsing"
    ''' <summary>
    ''' An internal parsing engine if called for.  Not used in (most) servers.
    ''' </summary>
    Private CustomDelimiters As ComDelimiters = Nothing

    Private myCustomSencenceSearch As Parsing.CustomSencenceSearch

#End Region


End Class
End Namespace
