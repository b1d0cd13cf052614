' Keeps a concurrent in-memory table of client sessions keyed by session ID, each bound to an API
' key. CreateOrUpdateSession reuses a session found for the key or builds one through the derived
' CreateSession, then renews it and purges stale entries. GetSession rejects unknown IDs, removes
' and rejects expired sessions, and renews the rest. Renewal sets the expiry five minutes ahead,
' and stale sessions (an hour past expiry) are purged only inside CreateOrUpdateSession.
Imports System.Collections.Concurrent

Public MustInherit Class APIKeyClientSessionServiceBase(Of T As IAPIKeyClientSession)
    Implements IAPIKeyClientSessionService(Of T)

    Private ReadOnly _ActiveSessions As New ConcurrentDictionary(Of String, T)

    Protected MustOverride Function CreateSession(apiKey As String) As T

    Public Function CreateOrUpdateSession(apiKey As String) As T Implements IAPIKeyClientSessionService(Of T).CreateOrUpdateSession

        ' Linear scan over every session; if several share this key, whichever the enumeration
        ' yields first is the one renewed.
        Dim session As T = _ActiveSessions.Values.Where(Function(x) x.APIKey = apiKey).FirstOrDefault()

        If session Is Nothing Then
            session = Me.CreateSession(apiKey)
            Call _ActiveSessions.TryAdd(session.SessionID, session)
        End If

        Call Me.RenewSession(session)

        Call Me.CleanupStaleSessions()

        Return session

    End Function

    Public Sub ClearSessions(apiKey As String) Implements IAPIKeyClientSessionService(Of T).ClearSessions
        Dim sessionsForAPIKey = _ActiveSessions.Values.Where(Function(x) x.APIKey = apiKey).ToList()
        For Each session In sessionsForAPIKey
            Dim s As T = Nothing
            Call _ActiveSessions.TryRemove(session.SessionID, s)
        Next
    End Sub

    Public Function GetSession(sessionID As String) As T Implements IAPIKeyClientSessionService(Of T).GetSession

        Dim session As T = Nothing

        If Not _ActiveSessions.TryGetValue(sessionID, session) Then
            Throw New ClientSessionNotFoundException
        End If

        ' An expired session is removed here even when it is not yet stale enough for the cleanup
        ' pass.
        If IsExpired(session) Then
            Call _ActiveSessions.TryRemove(sessionID, session)
            Throw New ClientSessionExpiredException
        End If

        Call Me.RenewSession(session)

        Return session

    End Function

    Protected Overridable Sub RenewSession(session As T)
        ' Example: renewed at 12:00 UTC, a session expires at 12:05 and counts as stale after
        ' 13:05.
        session.SessionExpiry = DateTime.UtcNow.AddMinutes(5)
    End Sub

    Protected Overridable Function IsSessionStale(session As T) As Boolean
        Return (session.SessionExpiry.AddHours(1) < DateTime.UtcNow)
    End Function

    Protected Function IsExpired(session As T) As Boolean
        Return (session.SessionExpiry < DateTime.UtcNow)
    End Function

    Private Sub CleanupStaleSessions()
        Dim sessions = _ActiveSessions.Values.Where(AddressOf Me.IsSessionStale).ToList()
        For Each c In sessions
            Dim temp = c.SessionID
            Call _ActiveSessions.TryRemove(temp, c)
        Next
    End Sub

End Class
