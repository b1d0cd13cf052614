''' <summary>
''' Client contract giving an observable stream of one server event type.
''' </summary>
Public Interface IEventClient
	Function WhenEvent(Of TEvent As {IServerEvent})() As IObservable(Of TEvent)
End Interface
