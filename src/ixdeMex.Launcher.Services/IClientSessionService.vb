' Loads, saves and deletes ClientSession records asynchronously by ID;
' SQLiteSettingsSessionFactory maps ClientSession through ClientSessionMapping.
Imports System.Threading.Tasks

Namespace ixdeMex.Launcher.Services

  Public Interface IClientSessionService

    Function GetAsync(id As Long) As Task(Of ClientSession)

    Function SaveAsync(clientSession As ClientSession) As Task

    Function DeleteAsync(clientSession As ClientSession) As Task

  End Interface

End Namespace
