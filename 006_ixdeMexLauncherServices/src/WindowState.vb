Namespace ixdeMex.Launcher.Services

  ''' <summary>
  ''' Normal is zero, so it is the default of an unset WindowState.
  ''' </summary>
  Public Enum WindowState
    Normal = 0
    Minimized = 1
    Maximized = 2
    FullScreen = 3
  End Enum

End Namespace
