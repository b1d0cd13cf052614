' Lists the two supported proxy protocols; SOCKS5 is 0, so an unset value reads as SOCKS5.
Namespace CommsV2

    Public Enum ProxyServerType
        SOCKS5 = 0
        HTTP = 1
    End Enum

End Namespace
