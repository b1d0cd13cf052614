''' <summary>
''' Session contract adding a read-only API key to IClientSession.
''' </summary>
Public Interface IAPIKeyClientSession
	Inherits IClientSession

	ReadOnly Property APIKey As String
End Interface
