''' <summary>
''' Converts between RpcContext and bytes for one PayloadFormat, using payload types and a
''' serializer. FormatPayload takes the context ByRef, so an implementation may replace it.
''' </summary>
Public Interface IPayloadFormatter

	ReadOnly Property PayloadFormat() As PayloadFormat
	Function FormatPayload(payloadTypes As IPayloadTypes, serializer As IPayloadSerializer, ByRef context As RpcContext) As Byte()
	Function UnformatPayload(payloadTypes As IPayloadTypes, serializer As IPayloadSerializer, bytes() As Byte) As RpcContext
End Interface
