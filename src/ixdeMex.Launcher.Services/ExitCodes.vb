' Process exit codes: zero is the default, followed by logout, bad version and exceptions.
Namespace ixdeMex.Launcher.Services

  Public Enum ExitCodes
    [Default] = 0
    Logout = 1
    BadVersion = 2
    LoginException = 3
    Exception = 4
  End Enum

End Namespace
