Imports ixdeMex.Framework.Core.Serialization

Namespace CommsV2
''' <summary>
''' Use this object as a UDP server to recieve information sent over a specific UDP port.
''' </summary>
''' <remarks></remarks>
Public Class UDPServer : Implements ixdeMex.Framework.CommsV2.IConnection

#Region "Events"

    Public Event RawDataReceived As IConnection.RawDataReceivedEventHandler Implements IConnection.RawDataReceived
    Public Event NewDataReceived As IConnection.NewDataReceivedEventHandler Implements IConnection.NewDataReceived
    Public Event StatusChanged As IConnection.StatusChangedEventHandler Implements IConnection.StatusChanged

    Public Event NewConnectionReceived(ByVal RemoteEndPoint As System.Net.IPEndPoint)
    Public Event NewConnectionRejected(ByVal RemoteEndPoint As System.Net.IPEndPoint, ByVal Reason As String)


    ''' <summary>
    ''' A fatal error occured, this client lost connection, should be closed and a new client should be created
    ''' </summary>
    ''' <param name="Message"></param>
    ''' <remarks></remarks>
    Public Event FatalErrorOccured(ByVal Message As String)

#End Region

#Region "Properties"

    Public Property ActiveCustomSentenceSearch As Parsing.CustomSencenceSearch Implements IConnection.ActiveCustomSentenceSearch

    Dim _MessageDelimiters As ComDelimiters = Nothing
    Public Property MessageDelimiters As ComDelimiters Implements IConnection.MessageDelimiters
        Get
            Return _MessageDelimiters
        End Get
        Set(value As ComDelimiters)
            ' Only a non-Nothing value installs a sentence search; it is bound to
            ' ParseSimpleSentence, so parsing reads whatever delimiters are current at call time.
            If value IsNot Nothing Then
                'We have begin and end messages to work with, create a custom sentence search
                Me.ActiveCustomSentenceSearch = New Parsing.CustomSencenceSearch(AddressOf Me.ParseSimpleSentence)
            ElseIf New Parsing.CustomSencenceSearch(AddressOf Me.ParseSimpleSentence).Equals(Me.ActiveCustomSentenceSearch) Then
                'The delimiter-based search can no longer run without delimiters, remove it
                Me.ActiveCustomSentenceSearch = Nothing
            End If
            _MessageDelimiters = value
        End Set
    End Property

    Dim _Status As ConnectionStatus = ConnectionStatus.NotStarted
    Public Property Status() As ConnectionStatus
        Get
            Return _Status
        End Get
        Private Set(value As ConnectionStatus)
            _Status = value
            ' StatusChanged fires on every assignment, even when the new value equals the old one.
            RaiseEvent StatusChanged(Me, _Status)
        End Set
    End Property

    Public ReadOnly Property FriendlyName As String Implements IConnection.FriendlyName
        Get
            Return "UDP Server"
        End Get
    End Property

    Public ReadOnly Property SettingsTypeName As String Implements IConnection.SettingsTypeName
        Get
            Return GetType(UDPServerSettings).FullName
        End Get
    End Property

    Public ReadOnly Property SerializedSettings As String Implements IConnection.SerializedSettings
        Get
            Dim settings As New UDPServerSettings

            settings.ListenPort = Me.ListenPort

            ' Only ListenPort is serialized; delimiters and the search are not saved.
            Return settings.Serialize
        End Get
    End Property

    ''' <summary>
    ''' Zero means unset; Start refuses to run with it.
    ''' </summary>
    Public Property ListenPort As Integer = 0

#End Region

#Region "Private data and properties"

    Protected RemoteEndPoint As System.Net.IPEndPoint = Nothing
    Private UDPSocket As Net.Sockets.Socket = Nothing

    ''' <summary>
    ''' Holds bytes carried across packets until a complete message can be cut from them.
    ''' </summary>
    Private Property UnusedBuffer As New List(Of Byte)

#End Region

#Region "Helper functions to modify connection state"

    Private Property IsShutdown As Boolean = True

#End Region

    Public ReadOnly Property IPAddress As String Implements IConnection.IPAddress
        Get
            If RemoteEndPoint IsNot Nothing AndAlso RemoteEndPoint.Address IsNot Nothing Then
                Return RemoteEndPoint.Address.ToString
            Else
                Return ""
            End If
        End Get
    End Property

#Region "Startup and shutdown"

    Public Sub Start() Implements IConnection.Start
        IsShutdown = False

        If ListenPort = 0 Then
            Throw New Exception("You can not start the UDP Server without first setting a valid listen port.")
        End If

        'Create a new UDP socket
        Dim NewSocket As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)

        'Use the selected port number bind the UDP socket.
        Dim ep As Net.EndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, ListenPort)
        ' Binds on all IPv4 interfaces; Bind throws if the port is already taken.
        Try
            NewSocket.Bind(ep)
        Catch ex As Exception
            NewSocket.Close()
            Throw
        End Try
        UDPSocket = NewSocket


        'Begin asynchronously receiving form this port.
        Dim Buffer() As Byte = New Byte(1023) {}
        ' The buffer goes in as the state object because the callback has no other way to reach
        ' it. Each receive reads at most 1024 bytes.
        UDPSocket.BeginReceiveFrom(Buffer, 0, 1024, Net.Sockets.SocketFlags.None, New Net.IPEndPoint(Net.IPAddress.Any, 0), AddressOf Me.UDPPacketReceived, Buffer)

        Status = ConnectionStatus.UDP_Active

    End Sub

    ''' <summary>
    ''' Immediately shuts down this UDP link and prevents any auto-connect functions
    ''' from facilitating a reconnection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Shutdown() Implements IConnection.Shutdown
        IsShutdown = True

        If UDPSocket IsNot Nothing Then
            ' Closing completes the pending receive. The callback then either sees UDPSocket as
            ' Nothing or has EndReceiveFrom throw into its Catch, and either way no new receive is
            ' posted.
            UDPSocket.Close()
            UDPSocket.Dispose()
            UDPSocket = Nothing
        End If

        Status = ConnectionStatus.Closed

    End Sub

#End Region

    Protected Sub UDPPacketReceived(ByVal ar As IAsyncResult)
        ' Nothing here means Shutdown ran, so the receive loop ends without re-arming.
        If UDPSocket IsNot Nothing Then
            'If the socket still exists do the following:
            Try
                'If we were sent a packet process it.

                'Get the buffer stuffed with data from the incoming packet
                Dim Buffer() As Byte = CType(ar.AsyncState, Byte())

                'Get the details of the remote endpoint
                Dim RemoteEP As Net.EndPoint = New Net.IPEndPoint(Net.IPAddress.Any, Me.ListenPort)

                ' RemoteEP is passed by reference and is overwritten with the sender's address.
                Dim bReceived As Integer = UDPSocket.EndReceiveFrom(ar, RemoteEP)
                ' Every packet replaces the reply target, so Send and IPAddress always refer to
                ' the most recent sender.
                Me.RemoteEndPoint = CType(RemoteEP, Net.IPEndPoint)

                ' This copies exactly bReceived bytes. A zero-length datagram gives bReceived = 0
                ' and an empty array.
                Dim dataBuf(bReceived - 1) As Byte
                Array.Copy(Buffer, 0, dataBuf, 0, bReceived)

                'Post the new data to the processing function and raise the raw data received event
                Me.ProcessNewData(dataBuf)
                ' ProcessNewData runs first, so NewDataReceived events for a packet fire before
                ' its RawDataReceived.
                RaiseEvent RawDataReceived(Me, dataBuf)

            Catch ex As Exception
                'Something went wrong during reception, most likely caused by an abrupt remote shutdown.
                'Ignore.
            End Try

            'Listen for more connections again...
            Try
                'Again, only if the socket still exists.
                If UDPSocket IsNot Nothing Then
                    ' Re-arm even after a failed packet, so one bad receive does not stop
                    ' listening.
                    Dim Buffer() As Byte = New Byte(1023) {}
                    UDPSocket.BeginReceiveFrom(Buffer, 0, 1024, Net.Sockets.SocketFlags.None, New Net.IPEndPoint(Net.IPAddress.Any, 0), AddressOf Me.UDPPacketReceived, Buffer)
                End If
            Catch ex As Exception

            End Try

        Else
            'The communication channel must have been terminated,
            'No action required

        End If
    End Sub

#Region "Sending"

    Public Sub Send(ByVal BytesToSend() As Byte) Implements IConnection.Send
        ' Nothing is sent before the first packet arrives or after Shutdown, and send errors are
        ' swallowed.
        If UDPSocket IsNot Nothing AndAlso RemoteEndPoint IsNot Nothing Then
            Try
                UDPSocket.SendTo(BytesToSend, 0, BytesToSend.Length, Net.Sockets.SocketFlags.None, RemoteEndPoint)
            Catch ex As Exception
                'There was an error transmitting the UDP packet to the previously recieved return address.

            End Try
        End If
    End Sub

    Public Sub Send(ByVal StringToSend As String) Implements IConnection.Send
        ' Characters outside 0 to 127 are encoded as '?'.
        Me.Send(System.Text.Encoding.ASCII.GetBytes(StringToSend))
    End Sub

#End Region

#Region "Message processing"

    Private Sub ProcessNewData(ByVal NewBytes() As Byte)
        ' Without a search, each packet is passed on as is with no buffering.
        If ActiveCustomSentenceSearch IsNot Nothing Then

            'A custom search type is set, follow that process
            UnusedBuffer.AddRange(NewBytes)

            'Check to see if we have an entire message yet. if not, leave. if so, process the message.
            If MessageDelimiters IsNot Nothing Then
                Dim EndSentenceReceived As Boolean = False
                Dim i As Integer = 0


                ' Only the new packet is scanned, and only the last one or two bytes of EndBytes
                ' are matched. For example, with EndBytes {13, 10}, a 10 preceded by 13 counts as
                ' an end, and so does a 10 at index 0, because its predecessor lies in an earlier
                ' packet.
                For i = NewBytes.Length - 1 To 0 Step -1
                    If NewBytes(i) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                        If i >= 1 And MessageDelimiters.EndBytes.Length > 1 Then
                            If NewBytes(i - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then
                                EndSentenceReceived = True
                            End If
                        Else
                            EndSentenceReceived = True
                        End If
                    End If
                Next

                If EndSentenceReceived OrElse MessageDelimiters.NumOfCharsAfterEndToRetrieve > 0 Then
                    'An end sentence was received in the data just returned. start the processing
                    Dim Datas = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                    ' A Nothing result leaves the buffer untouched, so its bytes wait for the next
                    ' end marker.
                    If Datas IsNot Nothing Then
                        'Post each found string to the new data event
                        For Each foundData In Datas.FoundStrings
                            RaiseEvent NewDataReceived(Me, foundData)
                        Next

                        'Store any bytes unused beyond the end of the frame in the new buffer
                        UnusedBuffer = Datas.RemainingBuffer
                    End If
                End If
            Else
                'We have no special message delimiters defined, just draw everything that is buffered and send it. all of it. always.
                Dim Datas = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                If Datas IsNot Nothing Then
                    For Each foundData In Datas.FoundStrings
                        RaiseEvent NewDataReceived(Me, foundData)
                    Next

                    'Finally, store any unused bytes in the unused buffer
                    UnusedBuffer = Datas.RemainingBuffer
                End If

            End If

        Else
            'Seems this communication port should be treated as a pure byte stream. Just post the new bytes to the next level along.
            RaiseEvent NewDataReceived(Me, NewBytes)
        End If
    End Sub

    Private Function ParseSimpleSentence(ByVal LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        'Port is set as type sentence + delimiters is set, start searching the buffer for a complete message
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function

#End Region

End Class

Public Class UDPServerSettings

    Public Property ListenPort As Integer

    Public Function Serialize() As String
        Return XMLSerialization.GetXMLString(Of UDPServerSettings)(Me)
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal XMLSerializedObject As String)
        Dim settings As UDPServerSettings = XMLSerialization.LoadFromXMLString(Of UDPServerSettings)(XMLSerializedObject)

        Me.ListenPort = settings.ListenPort
    End Sub

End Class
End Namespace
