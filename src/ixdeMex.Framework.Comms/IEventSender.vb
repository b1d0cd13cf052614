''' <summary>
''' Contract for sending one typed server event.
''' </summary>
Public Interface IEventSender

	Sub SendEvent(Of TEvent As {IServerEvent})(sourceEvent As TEvent)

End Interface
