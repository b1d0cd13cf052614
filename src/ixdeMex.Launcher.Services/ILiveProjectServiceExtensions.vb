' Adds an extension method that connects an ILiveProjectService from a Server object by passing on
' its host and proxy settings.
Imports ixdeMex.GeoServer.Launcher.Comms
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types

Namespace ixdeMex.Launcher.Services
Public Module ILiveProjectServiceExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Sub Connect(target As ILiveProjectService, server As Server)
        target.Connect(server.Host, server.ProxyMode, server.ProxyHost, server.ProxyUsername, server.ProxyPassword)
    End Sub
End Module
End Namespace
