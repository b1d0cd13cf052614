''' <summary>
''' Holds the header of a protocol message without its payload: the message type, the payload
''' format, and the transaction ID that correlates it.
''' </summary>
Public Structure ProtocolContext
    Public ReadOnly MessageType As MessageType
    Public ReadOnly PayloadFormat As PayloadFormat
    Public ReadOnly TransactionID As Int64

    Public Sub New(ByVal messageType As MessageType, payloadFormat As PayloadFormat, transactionID As Int64)
        Me.MessageType = messageType
        Me.PayloadFormat = payloadFormat
        Me.TransactionID = transactionID
    End Sub
End Structure
