''' <summary>
''' Formats and unformats RpcContext payloads by the chosen PayloadFormat.
''' </summary>
Public Interface IPayloadFormatterService

	Function FormatPayload(format As PayloadFormat, rpcContext As RpcContext) As Byte()
	Function UnformatPayload(format As PayloadFormat, bytes() As Byte) As RpcContext

End Interface
