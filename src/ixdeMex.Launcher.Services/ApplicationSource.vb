' Names two application sources; IServerService.GetServersAsync takes one as its argument.
Namespace ixdeMex.Launcher.Services

  Public Enum ApplicationSource
    Launcher = 0
    Explorer = 1
  End Enum

End Namespace
