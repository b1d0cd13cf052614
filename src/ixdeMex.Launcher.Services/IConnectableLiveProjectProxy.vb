' Adds a Connect step that takes connection settings, plus disposal, to ILiveProjectProxy.
Namespace ixdeMex.Launcher.Services

  Public Interface IConnectableLiveProjectProxy
    Inherits ILiveProjectProxy, IDisposable

    Sub Connect(settings As LiveProjectProxyConnectionSettings)

  End Interface

End Namespace
