Imports ixdeMex.Framework.Core
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Extensions.DependencyInjection

''' <summary>
''' Wraps one accepted client socket. Start arms an asynchronous receive loop, and each received
''' chunk is copied out and appended to UnusedBuffer. That buffer goes to
''' ActiveCustomSentenceSearch, whose sentences are raised as NewDataReceived, while the raw chunk
''' is raised as RawDatareceived. Sends are asynchronous and report their byte counts through
''' DataSent. A failed receive or send, a zero-byte read, or Shutdown raises ConnectionFaulted,
''' which TCPMultiServer handles by removing the connection.
''' </summary>
Public Class TCPMultiServerConnection
    Implements IServerConnection
    Public Event ConnectionFaulted(Sender As TCPMultiServerConnection)
    Public Event NewDataReceived(Sender As TCPMultiServerConnection, NewData As Byte())
    Public Event RawDatareceived(Sender As TCPMultiServerConnection, NewData As Byte())
    Public Event DataSent(Sender As TCPMultiServerConnection, BytesSent As Integer)
    Public ReadOnly Property IsActive As Boolean Implements IServerConnection.IsActive
        Get
            Return (ActiveSocket IsNot Nothing AndAlso ActiveSocket.Connected = True)
        End Get
    End Property
    Public ReadOnly Property IsRemote As Boolean Implements IServerConnection.IsRemote
        Get
            Dim Addr As System.Net.IPAddress = Nothing
            ' IPAddress returns an empty string once the socket is gone or its endpoint can't be
            ' read, so TryParse fails and the address captured in the constructor is used instead.
            If Not System.Net.IPAddress.TryParse(IPAddress, Addr) Then Addr = InitialRemoteAddress
            ' With no address at all, the client is counted as remote.
            If Addr Is Nothing Then Return True
            If Addr.IsIPv4MappedToIPv6 Then Addr = Addr.MapToIPv4()
            Return Not System.Net.IPAddress.IsLoopback(Addr)
        End Get
    End Property
    Public Property ActiveSocket As Socket = Nothing
    Public Property InactivityTimerActive As Boolean = False
    Public Property ActiveCustomSentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData)
    Public Property MessageDelimiters As ComDelimiters
    Public Property EventCounter As Long = 0
    Private InactivityTimer As Timer
    ''' <summary>
    ''' Captured at construction so IsRemote still has an answer after Shutdown clears ActiveSocket.
    ''' </summary>
    Private InitialRemoteAddress As System.Net.IPAddress = Nothing
    ''' <summary>
    ''' Reused by every receive, so each read fills at most 10240 bytes.
    ''' </summary>
    Private ReceiveBuffer(10240 - 1) As Byte
    Public ReadOnly Property IPAddress As String
        Get
            Try
                If ActiveSocket IsNot Nothing AndAlso ActiveSocket.RemoteEndPoint IsNot Nothing Then
                    Dim EP As IPEndPoint = TryCast(ActiveSocket.RemoteEndPoint, IPEndPoint)
                    If EP IsNot Nothing Then Return EP.Address.ToString()
                End If
            Catch ex As Exception

            End Try
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Starts True, so Send and the callbacks do nothing until Start clears it.
    ''' </summary>
    Private Property IsShutdown As Boolean = True
    Private LastDataEpoch As DateTime = DateTime.UtcNow
    ''' <summary>
    ''' Holds bytes the sentence search has not consumed yet, carrying a partial sentence over to
    ''' the next chunk.
    ''' </summary>
    Private _UnusedBuffer As New List(Of Byte)
    Public Property UnusedBuffer As List(Of Byte)
        Get
            Return _UnusedBuffer
        End Get
        Private Set(value As List(Of Byte))
            _UnusedBuffer = value
        End Set
    End Property
    Sub New(newSocket As Socket)
        ActiveSocket = newSocket
        Try
            Dim EP As IPEndPoint = TryCast(newSocket.RemoteEndPoint, IPEndPoint)
            If EP IsNot Nothing Then InitialRemoteAddress = EP.Address
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Start()
        IsShutdown = False
        ' Delimiters and the search must be set before Start, because the default parser is chosen
        ' only here; a search supplied by the caller is kept.
        If MessageDelimiters IsNot Nothing And ActiveCustomSentenceSearch Is Nothing Then
            ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence
        End If
        ActiveSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, New AsyncCallback(AddressOf ReceiveCallback), ActiveSocket)
        If InactivityTimerActive = True Then
            InactivityTimer = New Timer(AddressOf InactivityTimerElapsed, Nothing, 60000, 60000)
        End If
    End Sub
    Public Sub Shutdown()
        IsShutdown = True
        If InactivityTimer IsNot Nothing Then
            InactivityTimer.Dispose()
            InactivityTimer = Nothing
        End If
        If ActiveSocket IsNot Nothing Then
            If ActiveSocket.Connected Then
                ActiveSocket.Shutdown(SocketShutdown.Both)
            End If
            ActiveSocket.Close()
            ActiveSocket.Dispose()
            ActiveSocket = Nothing
        End If
        ' TCPMultiServer removes its ConnectionFaulted handler before calling this, so this raise
        ' does not re-enter its drop logic.
        RaiseEvent ConnectionFaulted(Me)
    End Sub
    Public Sub Send(bytes As Byte()) Implements IServerConnection.Send
        ' Calls made after Shutdown or without a socket are ignored, as are empty arrays.
        If IsShutdown Or ActiveSocket Is Nothing Then Exit Sub
        Try
            If bytes.Length = 0 Then Exit Sub
            ActiveSocket.BeginSend(bytes, 0, bytes.Length, SocketFlags.None, New AsyncCallback(AddressOf SendCallback), ActiveSocket)
        Catch ex As Exception
            Try
                RaiseEvent ConnectionFaulted(Me)
            Catch ex2 As Exception
                Console.WriteLine("Error faulting connection. Contact Contoso Support!!!")
            End Try
        End Try

    End Sub
    Private Sub ReceiveCallback(ar As IAsyncResult)
        ' A receive that completes after Shutdown must not touch the disposed socket.
        If IsShutdown Then Exit Sub
        Try
            Dim ClientSocket As Socket = CType(ar.AsyncState, Socket)
            Dim BytesRead As Integer = ClientSocket.EndReceive(ar)
            ' A zero-byte read means the peer closed its side.
            If (BytesRead = 0) Then
                RaiseEvent ConnectionFaulted(Me)
                Exit Sub
            End If

            LastDataEpoch = DateTime.Now.ToUniversalTime()
            ' Copied so the next BeginReceive can overwrite ReceiveBuffer while handlers still
            ' hold these bytes.
            Dim NewBytes((BytesRead - 1)) As Byte
            Array.Copy(ReceiveBuffer, 0, NewBytes, 0, BytesRead)
            ProcessNewData(NewBytes)
            RaiseEvent RawDatareceived(Me, NewBytes)
            ' Rearmed only after processing, so chunks are handled one at a time and in order.
            ActiveSocket.BeginReceive(ReceiveBuffer, 0, ReceiveBuffer.Length, SocketFlags.None, New AsyncCallback(AddressOf ReceiveCallback), ActiveSocket)
        Catch ex As Exception
            RaiseEvent ConnectionFaulted(Me)
        End Try

    End Sub
    Private Sub SendCallback(ar As IAsyncResult)
        If IsShutdown Then Exit Sub
        Try
            Dim ClientSocket As Socket = CType(ar.AsyncState, Socket)
            Dim BytesRead As Integer = ClientSocket.EndSend(ar)
            ' The byte count feeds DataSent, which TCPMultiServer adds to its bandwidth total.
            If (BytesRead = 0) Then
                RaiseEvent ConnectionFaulted(Me)
            Else
                RaiseEvent DataSent(Me, BytesRead)
            End If

        Catch ex As Exception
            RaiseEvent ConnectionFaulted(Me)
        End Try
    End Sub
    Private Sub InactivityTimerElapsed(state As Object)
    End Sub
    Private Sub ProcessNewData(NewBytes As Byte())
        If ActiveCustomSentenceSearch IsNot Nothing Then
            'Use custom analysis
            UnusedBuffer.AddRange(NewBytes)
            If MessageDelimiters IsNot Nothing Then
                'Simple start and end sentence parser
                Dim FoundEndBytes As Boolean = False
                Dim i As Integer = 0
                i = NewBytes.Length - 1
                ' Scans only the new chunk for the last end byte and requires the byte before it
                ' to match the second-last end byte. Example with a two-byte end A B: chunk {x, A,
                ' B} matches at index 2 because index 1 holds A. A chunk starting with B matches
                ' at index 0 without the check, so an end split across two chunks still triggers
                ' the search.
                Do While i >= 0
                    If NewBytes(i) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 1) Then
                        If i >= 1 And MessageDelimiters.EndBytes.Length > 1 Then
                            If NewBytes(i - 1) = MessageDelimiters.EndBytes(MessageDelimiters.EndBytes.Length - 2) Then FoundEndBytes = True
                        Else
                            FoundEndBytes = True
                        End If
                    End If
                    i -= 1 'Decrement the loop index.
                Loop
                'End of simple parsing FindEndBytes
                If FoundEndBytes = True Then
                    ' Without any end byte in the chunk, the search is skipped and the bytes
                    ' simply wait in UnusedBuffer.
                    Dim BSRD As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                    If BSRD IsNot Nothing Then
                        For Each NM As Byte() In BSRD.FoundStrings
                            RaiseEvent NewDataReceived(Me, NM)
                        Next
                        ' The search's leftover replaces the buffer; if the search returns
                        ' Nothing, the buffer keeps growing with every chunk.
                        UnusedBuffer = BSRD.RemainingBuffer
                        Exit Sub
                    End If
                End If
            Else
                'Some other parsing
                Dim BSRD As BufferSearchReturnData = ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                If BSRD IsNot Nothing Then
                    For Each NM As Byte() In BSRD.FoundStrings
                        RaiseEvent NewDataReceived(Me, NM)
                    Next
                    UnusedBuffer = BSRD.RemainingBuffer
                    Exit Sub
                End If
            End If

        Else 'Use raw broadcast
            ' With no search, each chunk is raised as it was read, so message boundaries follow
            ' TCP reads.
            RaiseEvent NewDataReceived(Me, NewBytes)
        End If
    End Sub

    ''' <summary>
    ''' Needs MessageDelimiters set; Start installs this parser only in that case.
    ''' </summary>
    Private Function ParseSimpleSentence(LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, MessageDelimiters.StartBytes, MessageDelimiters.EndBytes, MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function
End Class
