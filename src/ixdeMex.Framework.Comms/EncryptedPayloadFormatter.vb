''' <summary>
''' Adds a TripleDES layer around another formatter. FormatPayload has the inner formatter build the
''' bytes and then encrypts them, while UnformatPayload decrypts first and passes the plain bytes to
''' the inner formatter. The inner formatter is fixed at construction, and every instance and
''' message uses the same shared key and IV, so both ends must hold identical values.
''' </summary>
Public Class EncryptedPayloadFormatter
    Implements IPayloadFormatter

    Private ReadOnly _InnerFormatter As IPayloadFormatter
    ''' <summary>
    ''' Shared read-only values taken once from fixed ASCII text and used for both directions.
    ''' </summary>
    Private Shared ReadOnly _Key As Byte() = Text.Encoding.ASCII.GetBytes("REPLACE_WITH_24BYTE_KEY!")
    Private Shared ReadOnly _IV As Byte() = Text.Encoding.ASCII.GetBytes("IV_PLACE")

    Public Sub New(ByVal innerFormatter As IPayloadFormatter)
        If (innerFormatter Is Nothing) Then
            Throw New ArgumentNullException("innerFormatter")
        End If

        _InnerFormatter = innerFormatter
    End Sub


    Public ReadOnly Property PayloadFormat As PayloadFormat = PayloadFormat.Encrypted Implements IPayloadFormatter.PayloadFormat

#Region " Public methods "
    Public Function FormatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByRef context As RpcContext) As Byte() Implements IPayloadFormatter.FormatPayload
        Dim payloadBytes As Byte() = _InnerFormatter.FormatPayload(payloadTypes, serializer, context)
        Dim result As Byte() = TripleDES.Encrypt(payloadBytes, _Key, _IV)
        Return result
    End Function

    Public Function UnformatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByVal bytes As Byte()) As RpcContext Implements IPayloadFormatter.UnformatPayload
        ' Decryption must come before the inner parse, which reverses the order used in
        ' FormatPayload.
        Dim payloadBytes As Byte() = TripleDES.Decrypt(bytes, _Key, _IV)
        Dim result As RpcContext = _InnerFormatter.UnformatPayload(payloadTypes, serializer, payloadBytes)

        Return result
    End Function
#End Region

End Class
