''' <summary>
''' Connection contract to start, shut down and send bytes. It raises NewDataReceived,
''' RawDataReceived and StatusChanged events, and its buffer splitting is set through
''' MessageDelimiters or ActiveCustomSentenceSearch.
''' </summary>
Public Interface IConnection

	Event NewDataReceived(Sender As IConnection, NewData() As Byte)
	Event RawDataReceived(Sender As IConnection, NewData() As Byte)
	Event StatusChanged(Sender As IConnection, NewStatus As ConnectionStatus)

	Sub Start()
	Sub Shutdown()

	Sub Send(BytesToSend() As Byte)

	Property MessageDelimiters() As ComDelimiters
	Property ActiveCustomSentenceSearch As Func(Of List(Of Byte), BufferSearchReturnData)

	ReadOnly Property IPAddress() As String

End Interface
