' Manages downloaded application versions on disk. A download goes into a folder from GetTempPath,
' AddVersion then registers it under its version string, and the executable path is looked up by
' that same string.
Imports System.Threading.Tasks
Imports DynamicData

Namespace ixdeMex.Launcher.Services

  Public Interface IVersionService

    Function HasVersion(version As String) As Boolean
    Function GetTempPath() As String
    Sub AddVersion(version As String, tempDirPath As String)
    Function GetVersionsAsync() As Task(Of IObservableCache(Of VersionInfo, Long))
    Function GetVersionExecutablePathAsync(version As String) As Task(Of String)
    Sub DeleteVersion(version As String)

  End Interface

End Namespace
