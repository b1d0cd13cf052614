''' <summary>
''' Minimal session contract: a fixed identifier plus a settable expiry time.
''' </summary>
Public Interface IClientSession
	ReadOnly Property SessionID() As String
	Property SessionExpiry() As Date

End Interface
