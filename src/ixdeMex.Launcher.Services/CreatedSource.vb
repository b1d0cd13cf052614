' Three creation origins, User, Import and Config, stored as integers 0 to 2.
Namespace ixdeMex.Launcher.Services

  Public Enum CreatedSource
    User = 0
    Import = 1
    Config = 2
  End Enum

End Namespace
