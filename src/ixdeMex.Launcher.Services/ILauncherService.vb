' Starts an executable for a user, password hash, server and version.
Namespace ixdeMex.Launcher.Services

  Public Interface ILauncherService

    Sub Launch(exePath As String, username As String, passwordHash As String, server As Server, version As Version)

  End Interface

End Namespace
