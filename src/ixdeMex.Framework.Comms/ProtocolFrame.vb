''' <summary>
''' Holds one protocol message as its header fields plus raw payload bytes. The constructor stores
''' the caller's array reference as given.
''' </summary>
Public Structure ProtocolFrame
    Public ReadOnly MessageType As MessageType
    Public ReadOnly PayloadFormat As PayloadFormat
    Public ReadOnly TransactionID As Int64
    Public ReadOnly Payload() As Byte

    Public Sub New(ByVal messageType As MessageType, payloadFormat As PayloadFormat, transactionID As Int64, payload() As Byte)
        Me.MessageType = messageType
        Me.PayloadFormat = payloadFormat
        Me.TransactionID = transactionID
        Me.Payload = payload
    End Sub
End Structure
