' Async store of Server records: a single lookup by ID, an observable cache keyed by ID for each
' application source, save, delete, and marking one server as default.
Imports DynamicData

Namespace ixdeMex.Launcher.Services

  Public Interface IServerService

    Function GetServerAsync(id As Long) As Task(Of Server)
    Function GetServersAsync(source As ApplicationSource) As Task(Of IObservableCache(Of Server, Long))
    Function SaveServerAsync(server As Server) As Task
    Function DeleteServerAsync(id As Long) As Task
    Function SetDefaultAsync(id As Long) As Task

  End Interface

End Namespace
