''' <summary>
''' Tracks server connections per registration and event name. Add records one, Remove returns a
''' Boolean, and GetConnections lists those currently held.
''' </summary>
Public Interface IEventRegistrationService

	Sub Add(connection As IServerConnection, registration As IEventRegistration, eventName As String)
	Function Remove(connection As IServerConnection, registration As IEventRegistration, eventName As String) As Boolean
	Function GetConnections(registration As IEventRegistration, eventName As String) As IEnumerable(Of IServerConnection)

End Interface
