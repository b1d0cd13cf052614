' Declares an abstract server type that adds nothing to the inherited MTCPServer.
Option Explicit On

Imports ixdeMex.Framework.Core
Imports ixdeMex.Framework.Comms
Imports ixdeMex.Framework.Logging

Namespace CALVIZO
Public MustInherit Class CGCFMTCPServer
    Inherits ixdeMex.Framework.Comms.MTCPServer
End Class
End Namespace
