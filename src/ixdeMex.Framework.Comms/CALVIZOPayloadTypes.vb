''' <summary>
''' Payload type registry that always includes the CALVIZO timeout, exception and response types,
''' and can be seeded from another registry's types.
''' </summary>
Public Class CALVIZOPayloadTypes
    Inherits PayloadTypes

    Public Shared Function FromPayloadTypes(ByVal payloadTypes As IPayloadTypes) As CALVIZOPayloadTypes

        Dim result As New CALVIZOPayloadTypes
        result.AddTypes(payloadTypes.GetAllTypes())
        Return result

    End Function

    Public Sub New()

        AddTypes({GetType(CALVIZOCustomTimeout), GetType(CALVIZOException), GetType(CALVIZOResponseObject)})

    End Sub

End Class
