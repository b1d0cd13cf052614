''' <summary>
''' Default response with a single Exception slot, which RequestRouter fills when routing fails.
''' </summary>
Public Class Response
    Implements IResponse

    Public Sub New()

    End Sub

    Public Property Exception As CommsException Implements IResponse.Exception
End Class
