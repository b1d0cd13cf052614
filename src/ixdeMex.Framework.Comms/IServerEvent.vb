''' <summary>
''' Marker for objects a server pushes to its clients as events.
''' </summary>
Public Interface IServerEvent
End Interface
