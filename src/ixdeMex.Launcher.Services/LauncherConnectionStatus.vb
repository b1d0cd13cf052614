' Connection states reported by ILauncherProxy and ILiveProjectProxy, stored as integers 0 to 6.
Namespace ixdeMex.Launcher.Services

  Public Enum LauncherConnectionStatus
    Closed = 0
    OnError = 1
    Listening = 2
    Connecting = 3
    Connected = 4
    NotStarted = 5
    UDP_Active = 6
  End Enum

End Namespace
