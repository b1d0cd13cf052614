Namespace ixdeMex.Launcher.Services

  ''' <summary>
  ''' Restored is zero, so it is the default of an unset WindowState.
  ''' </summary>
  Public Enum WindowState
    Restored = 0
    Minimized = 1
    Maximized = 2
    Fullscreen = 3
  End Enum

End Namespace
