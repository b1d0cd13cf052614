''' <summary>
''' Session contract: create or renew per API key, clear a key's sessions, fetch by session ID.
''' </summary>
Public Interface IAPIKeyClientSessionService(Of T As IAPIKeyClientSession)

    Function CreateOrUpdateSession(apiKey As String) As T

    Sub ClearSessions(apiKey As String)

    Function GetSession(sessionID As String) As T

End Interface

Public Interface IAPIKeyClientSessionService
	Inherits IAPIKeyClientSessionService(Of IAPIKeyClientSession)
End Interface
