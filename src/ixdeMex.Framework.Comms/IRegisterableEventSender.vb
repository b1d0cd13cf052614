''' <summary>
''' Event sender that can also send an event tied to a registration.
''' </summary>
Public Interface IRegisterableEventSender
	Inherits IEventSender

	Sub SendRegisteredEvent(Of TEvent As {IRegisterableEvent(Of TRegistration)}, TRegistration As {IEventRegistration})(sourceEvent As TEvent, registration As TRegistration)
End Interface
