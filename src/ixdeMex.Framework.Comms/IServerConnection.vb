''' <summary>
''' Server-side connection contract: activity and remoteness flags plus sending bytes.
''' </summary>
Public Interface IServerConnection

	ReadOnly Property IsActive As Boolean
	ReadOnly Property IsRemote As Boolean

	Sub Send(bytes() As Byte)

End Interface
