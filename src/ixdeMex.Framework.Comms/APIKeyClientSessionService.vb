''' <summary>
''' Supplies the concrete session type for the generic base, so each new API key gets an
''' APIKeyClientSession.
''' </summary>
Public Class APIKeyClientSessionService
    Inherits APIKeyClientSessionServiceBase(Of IAPIKeyClientSession)
    Implements IAPIKeyClientSessionService

    Protected Overrides Function CreateSession(apiKey As String) As IAPIKeyClientSession
        Return New APIKeyClientSession(apiKey)
    End Function

End Class
