' How a connection reaches its host: with no proxy, through SOCKS5, or through a relay.
Namespace ixdeMex.Launcher.Services

  Public Enum ProxyMode
    Disabled = 0
    Socks5 = 1
    Relay = 2
  End Enum

End Namespace
