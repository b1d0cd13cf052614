''' <summary>
''' Client subscription to registerable events for a given typed registration.
''' </summary>
Public Interface IRegisterableEventClient
	Function WhenEvent(Of TEvent As {IRegisterableEvent(Of TRegistration)}, TRegistration As {IEventRegistration})(registration As TRegistration) As IObservable(Of TEvent)
End Interface
