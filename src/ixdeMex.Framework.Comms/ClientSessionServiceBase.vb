''' <summary>
''' Thread-shared session store keyed by SessionID with a sliding five-minute expiry: adding a
''' session, or fetching one that has not expired, moves its expiry to five minutes from now.
''' Expired sessions are removed when fetched. Sessions more than an hour past expiry are swept out
''' only when a session is added.
''' </summary>
Public Class ClientSessionServiceBase(Of T As {IClientSession})
	Implements IClientSessionService(Of T)

	Private ReadOnly _ActiveSessions As New Concurrent.ConcurrentDictionary(Of String, T)

	Public Function GetSession(sessionID As String) As T Implements IClientSessionService(Of T).GetSession

		Dim result As T = Nothing

		If Not _ActiveSessions.TryGetValue(sessionID, result) Then Throw New ClientSessionNotFoundException

		If IsExpired(result) Then

			' With expiry at 10:00 and the time now 10:02, the session is dropped here and the
			' caller gets ClientSessionExpiredException; the sweep would only treat it as stale
			' after 11:00.
			_ActiveSessions.TryRemove(sessionID, result)
			Throw New ClientSessionExpiredException

		End If

		RenewSession(result)

		Return result

	End Function

	Public Sub AddSession(session As T) Implements IClientSessionService(Of T).AddSession

		' With a duplicate SessionID the stored session stays, but the passed one is still
		' renewed.
		_ActiveSessions.TryAdd(session.SessionID, session)

		RenewSession(session)

		CleanupStaleSessions()

	End Sub

	Public Sub RemoveSessions([where] As Func(Of T, Boolean)) Implements IClientSessionService(Of T).RemoveSessions

		For Each session In _ActiveSessions.Values.Where([where]).ToList
			_ActiveSessions.TryRemove(session.SessionID, Nothing)
		Next

	End Sub

	Protected Overridable Sub RenewSession(session As T)
		session.SessionExpiry = Date.UtcNow.AddMinutes(5)
	End Sub

	Protected Overridable Function IsSessionStale(session As T) As Boolean
		Return session.SessionExpiry.AddHours(1) < Date.UtcNow
	End Function

	Protected Function IsExpired(session As T) As Boolean
		Return session.SessionExpiry < Date.UtcNow
	End Function

	Private Sub CleanupStaleSessions()

		For Each session In _ActiveSessions.Values.Where(AddressOf IsSessionStale).ToList
			_ActiveSessions.TryRemove(session.SessionID, session)
		Next

	End Sub

End Class
