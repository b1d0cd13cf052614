' Read-only image payload: raw bytes plus an integer width and height.
Namespace Media

    Public Interface IImageData

        ReadOnly Property Data As Byte()

        ReadOnly Property Width As Integer

        ReadOnly Property Height As Integer

    End Interface


End Namespace
