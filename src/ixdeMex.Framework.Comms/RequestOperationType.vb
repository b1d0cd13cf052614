''' <summary>
''' Read, create, update or delete kind attached to a request.
''' </summary>
Public Enum RequestOperationType
	Read
	Create
	Update
	Delete
End Enum
