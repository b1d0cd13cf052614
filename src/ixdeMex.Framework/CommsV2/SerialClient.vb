Imports ixdeMex.Framework.Core
Imports ixdeMex.Framework.CommsV2.Parsing
Imports System.IO.Ports

Namespace CommsV2
''' <summary>Relatively simple Serial Port Client Class.  Think serial button box/track light/track range finder type devices.</summary>
''' <remarks></remarks>
Public Class SerialClient
    Implements IConnection


    ''' <summary>
    ''' Every handler below runs on the thread that raises it; the DataReceived path raises
    ''' RawDataReceived and NewDataReceived on the SerialPort's own event thread, not the caller's.
    ''' </summary>
    Public Event StatusChanged As IConnection.StatusChangedEventHandler Implements IConnection.StatusChanged
    Public Event NewDataReceived As IConnection.NewDataReceivedEventHandler Implements IConnection.NewDataReceived
    Public Event RawDataReceived As IConnection.RawDataReceivedEventHandler Implements IConnection.RawDataReceived

    ''' <summary>
    ''' Delegate point to the [Function] which can return possible custom sentences from raw buffer data.  Note you must still 
    ''' prove the delimeters to allow this function to properly return data.  Those are set via the <see cref="SerialClient.MessageDelimiters"/>
    ''' Property.  </summary>
    ''' <value>Type <see cref="CustomSencenceSearch"/> [Delegate pointer to a <see cref="Function"/>]</value>
    ''' <remarks>If you set this property, you must also set the <see cref="SerialClient.MessageDelimiters"/> for any usefulness.
    ''' The purpose of this function is to look though the LocalBuffer, using the Message delimeters and use any information present
    ''' to parse the data into entire sentences, and allow for the providance of additional data return capabilites, such as returning
    ''' the position in the message string of possible sub-strings, etc.  Your 
    ''' Parse Function SHOULD HANDLE sending the individual sentences as they are found in the 
    ''' <see cref="SerialClient.NewDataReceived"/> Event directly.</remarks>
    Public Property ActiveCustomSentenceSearch As CustomSencenceSearch Implements IConnection.ActiveCustomSentenceSearch

    ''' <summary>Defines a set of start, end, and expected partial sentence setting values for use when parsing
    ''' Data from a serial or other data stream into complete end-terminated sentences, which may contain multiple 
    ''' start values within.</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Setting this value will cause the <see cref="ActiveCustomSentenceSearch"/> 
    ''' be set the a simple search instance.  If you do not 
    ''' set this value, but do set the <see cref="ActiveCustomSentenceSearch"/>, this field will be ignored.</remarks>
    Public Property MessageDelimiters As ComDelimiters Implements IConnection.MessageDelimiters

    Public Property Status As ConnectionStatus
        Get
            Return _Status
        End Get
        Private Set(value As ConnectionStatus)
            ' Each assignment raises StatusChanged, even when the new value equals the old one.
            _Status = value
            RaiseEvent StatusChanged(Me, _Status)
        End Set
    End Property

    ''' <summary>
    ''' Set on the field, so no StatusChanged is raised while the object is being built.
    ''' </summary>
    Private _Status As ConnectionStatus = ConnectionStatus.NotStarted

    Public ReadOnly Property FriendlyName As String Implements IConnection.FriendlyName
        Get
            Return "Serial Client"
        End Get
    End Property

    Public ReadOnly Property SettingsTypeName As String Implements IConnection.SettingsTypeName
        Get
            Return GetType(SerialClientSettings).FullName
        End Get
    End Property

    Public ReadOnly Property SerializedSettings As String Implements IConnection.SerializedSettings
        Get
            ' Only ComPort and BaudRate go into the XML; Parity, DataBits and StopBits are not
            ' included.
            Dim tmpSets As New SerialClientSettings
            tmpSets.ComPort = ComPort
            tmpSets.BaudRate = BaudRate

            Return tmpSets.Serialize()
        End Get
    End Property

    Public ReadOnly Property IPAddress As String Implements IConnection.IPAddress
        Get
            ' A serial connection has no network address, so this is always empty.
            Return ""
        End Get
    End Property


    ''' <summary>
    ''' The currently active <see cref="SerialPort">COM Port</see>
    ''' </summary>
    ''' <value>new value can only be set if this property is nothing.</value>
    ''' <returns>null/nothing if no port has been activated or configured for use.  Else returns a <see cref="component">Serial Port</see> </returns>
    ''' <remarks></remarks>
    Private Property ActiveComPort As SerialPort

    ''' <summary>
    ''' Holds the COM Port designator for configuration of the <see cref="SerialClient.ActiveComPort">Active COM Port</see>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ComPort As String


    ''' <summary>
    ''' Baud, or Clock Rate of the COM Port Signal
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BaudRate As Integer

    ''' <summary>
    ''' Configured value for the <see cref="ActiveComPort">COM Port's </see> Parity behavior.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Parity As System.IO.Ports.Parity = IO.Ports.Parity.None

    ''' <summary>
    ''' Number of data bits to expect in each COM Port Clock cycle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataBits As Integer = 8

    ''' <summary>
    ''' Number of stop bits to expect at the end of each byte being sent across the COM Port wire.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StopBits As System.IO.Ports.StopBits = IO.Ports.StopBits.One

    ''' <summary>
    ''' Used internally for holding unused buffer data when parsing the message stream.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property UnusedBuffer As New List(Of Byte)


    Public Sub Send(BytesToSend() As Byte) Implements IConnection.Send
        Try
            ActiveComPort.Write(BytesToSend, 0, BytesToSend.Length)
        Catch ex As Exception
            Status = ConnectionStatus.OnError
        End Try
    End Sub

    Public Sub Send(StringToSend As String) Implements IConnection.Send
        ' Encoding.ASCII maps each character above 127 to "?" (63), so non-ASCII text is sent
        ' altered.
        Dim bytesToSend() As Byte = System.Text.Encoding.ASCII.GetBytes(StringToSend)

        Send(bytesToSend)
    End Sub

    Public Sub Start() Implements IConnection.Start
        Try

            ' A set MessageDelimiters replaces any search already assigned, so the built-in parser
            ' wins whenever delimiters exist.
            If Me.MessageDelimiters IsNot Nothing Then
                'Need to Set the Active pointer, otherwise, we have no function to use.
                ActiveCustomSentenceSearch = AddressOf ParseSimpleSentence
            End If

            ' A Nothing ComPort also compares equal to "" in VB, so it is rejected here as well,
            ' before any port object is created.
            If Me.ComPort = "" Or Me.BaudRate = 0 Then
                Throw New Exception("You can not start the Serial Client without first setting a valid Com Port and Baud Rate.")
            End If

            ' A second Start while a port is held opens nothing new and raises no status change.
            If ActiveComPort Is Nothing Then
                Dim localComPort As New SerialPort(Me.ComPort, Me.BaudRate, Me.Parity, DataBits, StopBits)

                'Assign Event Handlers
                AddHandler localComPort.DataReceived, AddressOf DataReceivedHandler
                AddHandler localComPort.ErrorReceived, AddressOf ErrorReceivedHandler

                ' Open throws if the port is missing or busy, which jumps to the catch before
                ' ActiveComPort is assigned, so it stays Nothing.
                localComPort.Open()

                Status = ConnectionStatus.Connected

                'if we make it here, the com port is open, if not, it would have thrown an error and we'd have gotted caught and status would be the error version.

                Me.ActiveComPort = localComPort
            End If

        Catch ex As Exception
            ' Status becomes OnError, raising StatusChanged, before the exception reaches the
            ' caller.
            Status = ConnectionStatus.OnError
            Throw ex

        End Try

    End Sub

    Public Sub Shutdown() Implements IConnection.Shutdown
        If ActiveComPort IsNot Nothing Then
            'Remove Event Handlers
            RemoveHandler ActiveComPort.DataReceived, AddressOf DataReceivedHandler
            ' Handlers are detached before Close so no further data callbacks reach this instance.
            RemoveHandler ActiveComPort.ErrorReceived, AddressOf ErrorReceivedHandler

            ActiveComPort.Close()
            ActiveComPort = Nothing
        End If

    End Sub

    Private Sub DataReceivedHandler(sender As Object, e As SerialDataReceivedEventArgs)
        'If we made it here, we got NEW data...

        Dim incomingSerialPort As SerialPort = DirectCast(sender, SerialPort)

        'Get the new Data
        Dim incomingData(incomingSerialPort.BytesToRead - 1) As Byte

        ' BytesToRead of 0 gives a zero-length array, so both events can fire with no bytes.
        Dim bytesRead As Integer = incomingSerialPort.Read(incomingData, 0, incomingData.Length)
        ReDim Preserve incomingData(bytesRead - 1)

        ' Fires for every chunk, before and regardless of any sentence search.
        RaiseEvent RawDataReceived(Me, incomingData)

        'Call the new data event with only JUST the new stuff
        If Me.ActiveCustomSentenceSearch IsNot Nothing Then
            'We will need to search for full active sentences as defined by the active search function

            'Add the new Data to the unused buffer.
            UnusedBuffer.AddRange(incomingData)

            If Me.MessageDelimiters IsNot Nothing Then
                Dim endIsNear As Boolean = False

                'this means we only bother checking if we should go looking for a full sentence from end-data
                'note that if we have NO [default] end data, then we just go for it.
                Dim indexToCheck As Integer = 0
                ' Only the newly arrived chunk is scanned, not UnusedBuffer. EndBytes must hold at
                ' least one byte, or the index below is -1.
                indexToCheck = incomingData.Length - 1
                While indexToCheck >= 0
                    ' At most the last two EndBytes are compared here; longer end markers are left
                    ' for the search function to confirm. With EndBytes {13,10}, a chunk ending
                    ' 13,10 matches.
                    If incomingData(indexToCheck) = Me.MessageDelimiters.EndBytes(Me.MessageDelimiters.EndBytes.Length - 1) Then
                        ' A hit at index 0 counts without its predecessor, because that byte
                        ' arrived in an earlier chunk. With EndBytes {13,10}, a chunk starting
                        ' with 10 sets endIsNear.
                        If indexToCheck >= 1 AndAlso Me.MessageDelimiters.EndBytes.Length >= 2 Then
                            If incomingData(indexToCheck - 1) = Me.MessageDelimiters.EndBytes(Me.MessageDelimiters.EndBytes.Length - 2) Then
                                endIsNear = True
                            End If
                        Else
                            'Means the last character of the end string was at the first position of the incoming data, 
                            'meaning that there was at least one SINGLE END BYTE in the stream on this callback
                            'in any case, we ARE at the current end of a potential sentence, either because the sentence
                            'IS this string, or is ending with THIS string.

                            'It may turn out that another sentence search is required to put together an ACTUAL end or not.
                            'But it is worth launching since we DO have SOME end to a sentence in the incoming data.

                            endIsNear = True
                        End If
                    End If
                    ' The scan covers the whole chunk; there is no early exit after a match.
                    indexToCheck = indexToCheck - 1
                End While

                ' With no end byte in this chunk, the data just accumulates in UnusedBuffer until
                ' one arrives.
                If endIsNear Then
                    'Launch the parearser...
                    Dim newMessagesFound As BufferSearchReturnData = Me.ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                    ' A Nothing result leaves UnusedBuffer as it was, to be searched again on the
                    ' next end byte.
                    If newMessagesFound IsNot Nothing Then
                        'Fire off the messages obviously if there are any
                        'Note that we require that the search function, ALSO return the buffer it thinks is unused for next pass, and remove the ones it found.

                        For Each newSentence As Byte() In newMessagesFound.FoundStrings
                            ' Sentences are raised in the order returned, before UnusedBuffer is
                            ' replaced.
                            RaiseEvent NewDataReceived(Me, newSentence)
                        Next

                        'Remove all the found sentences from the local, and set it to the UnusedBuffer
                        Me.UnusedBuffer = newMessagesFound.RemainingBuffer

                        'This will also remove the first few sentences, those not being between any delimiters.

                        'NOTE THAT THIS METHOD SHOULD NOT LEAVE ANY IMPORTANT DATA as to whether there IS ANOTHER MESSAGE hidden in later pieces 
                        'of this pass through the search function, and if there is, that it is STILL THERE!

                        'NOTE THAT IF THE LOCAL BUFFER does NOT get made smaller in a useful way after each callback  
                        'The caller thinks there is a full message, and this method call thinks there isn't, then you'll have infinite loops!  NEVER return the FULL BUFFER on EVERY CALL!
                    End If
                End If
            Else
                'NO simple sentence delimers/markers/delimeters, so[this is actually default for now] - just simply search for onle in/out sentence markers/delimiters and sentences to split them up.
                Dim newMessagesFound As BufferSearchReturnData = Me.ActiveCustomSentenceSearch.Invoke(UnusedBuffer)
                ' Without delimiters the custom search runs on every chunk, not only when an end
                ' byte is seen.
                If newMessagesFound IsNot Nothing Then
                    'Fire off the messages obviously if there are any
                    'Note that we require that the search function, ALSO return the buffer it thinks is unused for next pass, and remove the ones it found.
                    For Each newSentence As Byte() In newMessagesFound.FoundStrings
                        RaiseEvent NewDataReceived(Me, newSentence)
                    Next

                    'Remove all the found sentences from the local, and set it to the UnusedBuffer
                    Me.UnusedBuffer = newMessagesFound.RemainingBuffer

                    'This will also remove the first few sentences, those not being between any delimiters.

                    'NOTE THAT THIS METHOD SHOULD NOT LEAVE ANY IMPORTANT DATA as to whether there IS ANOTHER MESSAGE hidden in later pieces 
                    'of this pass through the search function, and if there is, that it is STILL THERE!

                    'NOTE THAT IF THE LOCAL BUFFER does NOT get made smaller in a useful way after each callback  
                    'The caller thinks there is a full message, and this method call thinks there isn't, then you'll have infinite loops!  NEVER return the FULL BUFFER on EVERY CALL!

                End If

            End If

        Else
            ' With no search function, NewDataReceived gets each raw chunk as-is, so a message can
            ' arrive split across several events.
            RaiseEvent NewDataReceived(Me, incomingData)

        End If
    End Sub

    Private Sub ErrorReceivedHandler(sender As Object, e As SerialErrorReceivedEventArgs)
    End Sub

    ''' <summary>
    ''' simple Overrides to the <see cref="CustomParsing.FindByteSentencesInBuffer(List(Of Byte), Byte(), Byte())">
    ''' Find Byte Sentences in Buffer </see> to allow for providing particular values of sentence start, end, and not
    ''' just the overrides required by the original Call.
    ''' </summary>
    ''' <param name="LocalBuffer"></param>
    ''' <returns></returns>
    ''' <remarks> Simple used the <see cref="MessageDelimiters"/> property to set the characters expected for start and end
    ''' of sentences.  This is then use by <see cref="CustomParsing.FindByteSentencesInBuffer(List(Of Byte), Byte(), Byte())"/>
    ''' to find full sentences in the <paramref name="LocalBuffer"/></remarks>
    Private Function ParseSimpleSentence(LocalBuffer As List(Of Byte)) As BufferSearchReturnData
        ' MessageDelimiters is read on every call, so changes made after Start apply to the next
        ' search.
        Return CustomParsing.FindByteSentencesInBuffer(LocalBuffer, Me.MessageDelimiters.StartBytes, Me.MessageDelimiters.EndBytes, Me.MessageDelimiters.NumOfCharsAfterEndToRetrieve)
    End Function
End Class
End Namespace
