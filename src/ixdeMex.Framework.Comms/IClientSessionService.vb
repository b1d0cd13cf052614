''' <summary>
''' Session store contract: fetch by identifier, add a session, and remove by predicate.
''' </summary>
Public Interface IClientSessionService(Of T As {IClientSession})

	Function GetSession(sessionID As String) As T
	Sub AddSession(session As T)
	Sub RemoveSessions([where] As Func(Of T, Boolean))

End Interface
