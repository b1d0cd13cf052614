''' <summary>
''' Session contract adding a read-only numeric user identifier.
''' </summary>
Public Interface IUserIDClientSession
	Inherits IClientSession

	ReadOnly Property UserID As Long

End Interface
