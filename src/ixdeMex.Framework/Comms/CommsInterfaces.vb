Namespace Comms

  Public Interface IClientConnection
    Event NewDataReceived(ByVal Sender As IClientConnection, ByVal NewDataBytes() As Byte)
    Event StatusChangeReported(ByVal Sender As IClientConnection, ByVal NewStatus As ConnectionStatus)
    ReadOnly Property Status As ConnectionStatus
    Sub Connect(ByVal ConnectionSettings As IClientSettings)
    Sub Close()
    Sub Send(ByVal StringToSend As String)
    Sub Send(ByVal BytesToSend() As Byte)
  End Interface

  Public Interface IClientSettings
    Property CustomParsingDelimiters As ComDelimiters
    Property CustomParsingFunction As Parsing.CustomSencenceSearch
  End Interface

  Public Interface IMTCPServer
    ReadOnly Property Connections As IList(Of IMTCPConnection)
    Sub Listen(ByVal ListenPort As Integer)
    ''' <summary>
    ''' When a listener built on MTCPServer accepts a connection, a parsing function set here is
    ''' used ahead of any delimiters, and with neither the connection is given raw data.
    ''' </summary>
    Sub Listen(ByVal ListenPort As Integer, ByVal ParsingFunctionToUse As Parsing.CustomSencenceSearch)
    Sub Listen(ByVal ListenPort As Integer, ByVal ComDelimitersToUse As ComDelimiters)
    Sub Close()
    ''' <summary>
    ''' MTCPServer closes the connection and removes it from Connections while holding a lock on
    ''' that list; its inactivity timer also sends expired connections here.
    ''' </summary>
    Sub HandleFaultedConnection(ByVal FaultedConnection As IMTCPConnection)
  End Interface

  Public Interface IMTCPConnection
    Event ConnectionFaulted(ByVal FaultedConnection As IMTCPConnection)
    Property Socket As Net.Sockets.Socket
    ReadOnly Property Buffer() As Byte()
    Property BytesTransferred As Integer
    Property UnusedBuffer As List(Of Byte)
    ''' <summary>
    ''' This is compared with Now.ToUniversalTime, so it should hold UTC.
    ''' </summary>
    ReadOnly Property LastDataReceiptEpoch As DateTime
    Sub Send(ByVal StringToSend As String)
    Sub Send(ByVal BytesToSend() As Byte)
    Sub Close()
    Property Tag As Object
  End Interface

  Public NotInheritable Class Parsing
    ''' <summary>
    ''' CustomParsing.FindByteSentencesInBuffer fits this signature. It returns Nothing when no
    ''' complete sentence is found, and it removes consumed bytes from the given list in place.
    ''' </summary>
    Delegate Function CustomSencenceSearch(ByVal ByteBuffer As List(Of Byte)) As BufferSearchReturnData
  End Class
End Namespace
