''' <summary>
''' Proxy protocol choice: SOCKS5 or HTTP.
''' </summary>
Public Enum ProxyServerType
	SOCKS5
	HTTP
End Enum
