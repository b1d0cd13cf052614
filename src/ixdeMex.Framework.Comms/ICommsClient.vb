''' <summary>
''' Startable client raising received byte arrays, with a pluggable buffer-search delegate.
''' </summary>
Public Interface ICommsClient
	Inherits IStartShutdown

	Event NewDataReceived(data() As Byte)

	Property SentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData)

	Sub Send(bytes() As Byte)

End Interface
