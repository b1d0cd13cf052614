''' <summary>
''' Picks a formatter by PayloadFormat and runs it with the single type registry and serializer
''' given at construction, so callers supply only the format and the context or bytes. Formatters
''' are keyed by the PayloadFormat each one reports, not by the format it was created for.
''' </summary>
Public Class PayloadFormatterService
    Implements IPayloadFormatterService

    Private ReadOnly _payloadTypes As IPayloadTypes
    Private ReadOnly _formatters As Dictionary(Of PayloadFormat, IPayloadFormatter)
    Private ReadOnly _serializer As IPayloadSerializer

    Public Sub New(ByVal payloadTypes As IPayloadTypes,
                   ByVal formatters As IPayloadFormatter(),
                   ByVal serializers As IPayloadSerializer())
        If (payloadTypes Is Nothing) Then
            Throw New ArgumentNullException("payloadTypes")
        End If

        ' An empty array is also rejected with ArgumentNullException.
        If (formatters Is Nothing OrElse formatters.Length = 0) Then
            Throw New ArgumentNullException("formatters")
        End If

        '' for now assume that just one serializer; otherwise need additional logic to include serializrs in the payload along with
        '' the format specified.....
        If (serializers Is Nothing OrElse serializers.Length <> 1) Then
            Throw New Exception("PayloadFormatterService only supports one serializer for now")
        End If

        _payloadTypes = payloadTypes
        ' If two formatters report the same PayloadFormat, ToDictionary throws ArgumentException.
        _formatters = formatters.ToDictionary(Of PayloadFormat, IPayloadFormatter)(Function(x) x.PayloadFormat, Function(x) x)
        _serializer = serializers(0)
    End Sub

    Public Function FormatPayload(format As PayloadFormat, rpcContext As RpcContext) As Byte() Implements IPayloadFormatterService.FormatPayload
        Return GetFormatter(format).FormatPayload(_payloadTypes, _serializer, rpcContext)
    End Function

    Public Function UnformatPayload(format As PayloadFormat, bytes As Byte()) As RpcContext Implements IPayloadFormatterService.UnformatPayload
        Return GetFormatter(format).UnformatPayload(_payloadTypes, _serializer, bytes)
    End Function

    Private Function GetFormatter(format As PayloadFormat) As IPayloadFormatter
        Dim result As IPayloadFormatter = Nothing

        If (_formatters.TryGetValue(format, result) = False) Then
            ' A format with no registered formatter fails here, before any bytes are read or
            ' written.
            Throw New Exception($"{NameOf(IPayloadFormatter)} not found for {format}")
        End If

        Return result
    End Function
End Class
