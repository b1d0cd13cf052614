Namespace CommsV2
  Public Interface IConnection
    ReadOnly Property IPAddress() As String
    'Inbound Events
    Event NewDataReceived(ByVal Sender As IConnection, ByVal NewData() As Byte)
    ''' <summary>
    ''' In TCPClient this carries every received chunk once a connection is open, while
    ''' NewDataReceived carries each parsed sentence, or the whole chunk when no sentence search is
    ''' set.
    ''' </summary>
    Event RawDataReceived(ByVal Sender As IConnection, ByVal NewData() As Byte)
    Event StatusChanged(ByVal Sender As IConnection, ByVal NewStatus As ConnectionStatus)
    'Outbound Events
    Sub Start()
    Sub Shutdown()
    Sub Send(ByVal StringToSend As String)
    Sub Send(ByVal BytesToSend() As Byte)
    'Properties
    ReadOnly Property FriendlyName() As String
    ReadOnly Property SettingsTypeName() As String
    ReadOnly Property SerializedSettings() As String
    Property MessageDelimiters() As ComDelimiters
    'Custom Parsing Function
    Property ActiveCustomSentenceSearch As Parsing.CustomSencenceSearch

  End Interface

  Public Enum ConnectionStatus
    Closed
    OnError
    Listening
    Connecting
    Connected
    NotStarted
    UDP_Active
  End Enum

  Public NotInheritable Class Parsing
    ''' <summary>
    ''' A search gets the pending bytes and returns Nothing until a complete sentence exists;
    ''' otherwise it returns the sentences plus the leftover bytes, which are kept for the next
    ''' chunk.
    ''' </summary>
    Delegate Function CustomSencenceSearch(ByVal ByteBuffer As List(Of Byte)) As BufferSearchReturnData
  End Class

End Namespace
