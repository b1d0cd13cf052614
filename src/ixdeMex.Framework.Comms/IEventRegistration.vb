''' <summary>
''' Filter a client registers for an event; equal registrations receive the same events.
''' </summary>
Public Interface IEventRegistration
	Inherits IEquatable(Of IEventRegistration)
End Interface
