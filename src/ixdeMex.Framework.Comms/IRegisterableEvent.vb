''' <summary>
''' Server event that accepts an event registration; the generic form adds a strongly typed
''' Registration property.
''' </summary>
Public Interface IRegisterableEvent
	Inherits IServerEvent

	Sub SetRegistration(registration As IEventRegistration)

End Interface

Public Interface IRegisterableEvent(Of TRegistration As IEventRegistration)
	Inherits IRegisterableEvent

	Property Registration As TRegistration

End Interface
