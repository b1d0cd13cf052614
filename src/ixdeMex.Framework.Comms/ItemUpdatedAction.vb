''' <summary>
''' Kind of change applied to an item: added, updated or deleted.
''' </summary>
Public Enum ItemUpdatedAction
	Added
	Updated
	Deleted
End Enum
