''' <summary>
''' Server event that also carries an ItemUpdatedAction in its Action property.
''' </summary>
Public Interface IItemUpdatedEvent
	Inherits IServerEvent

	Property Action As ItemUpdatedAction

End Interface
