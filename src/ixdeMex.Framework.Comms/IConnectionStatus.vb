''' <summary>
''' Publishes connection status changes as an observable stream.
''' </summary>
Public Interface IConnectionStatus

	ReadOnly Property WhenConnectionStatusUpdated As IObservable(Of ConnectionStatus)

End Interface
