''' <summary>
''' Maps each PayloadFormat to a formatter built on CALVIZOPayloadFormatter, used alone or wrapped
''' by an encrypting or compressing formatter. A new instance is returned on every call.
''' </summary>
Public Class DefaultPayloadFormatterFactory
    Implements IPayloadFormatterFactory

    Public Function Create(format As PayloadFormat) As IPayloadFormatter Implements IPayloadFormatterFactory.Create
        Select Case format
            ' A formatter created for CustomBinary still reports UnEncrypted from its
            ' PayloadFormat property.
            Case PayloadFormat.UnEncrypted, PayloadFormat.CustomBinary
                ' The CALVIZO payload is itself the binary layout: length-prefixed name, count and
                ' typed values.
                Return New CALVIZOPayloadFormatter()

            Case PayloadFormat.Encrypted
                Return New EncryptedPayloadFormatter(New CALVIZOPayloadFormatter())

            Case PayloadFormat.GZip
                Return New GZipPayloadFormatter(New CALVIZOPayloadFormatter())

            Case Else
                Throw New NotSupportedException

        End Select
    End Function
End Class
