' Looks up and stores cached file bytes under a hash paired with a version string.
Namespace ixdeMex.Launcher.Services

  Public Interface IFileCacheService

    Function GetFile(hash As String, version As String) As FileCache

    Sub AddFile(hash As String, fileName As String, version As String, data As Byte())

  End Interface

End Namespace
